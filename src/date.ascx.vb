' Renders day, month and year drop-down lists as raw HTML and places them in a server-side element
' on every load of the user control. The host sets the public properties before Load: which lists
' to show, the name prefix, the year offsets, the preselected values, the caption table and the
' culture. Page_Load1 reads those fields, picks month names and captions, builds the select markup
' and assigns it to DateText. Posted values arrive under the names prefix_Day, prefix_Month and
' prefix_Year.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Resources
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports Microsoft.VisualBasic

Public Class UserControl_Date
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Receives all the generated markup through InnerHtml, and Page_Load1 replaces it on each
    ''' load.
    ''' </summary>
    Protected WithEvents DateText As HtmlGenericControl

    ''' <summary>
    ''' StYear and EnYear hold year offsets from the current year until Page_Load1 turns them into
    ''' absolute years.
    ''' </summary>
    Private StYear As Integer
    Private EnYear As Integer
    Private SelDay As Integer
    Private SelMonth As Integer
    Private SelYear As Integer

    Private LangIDValue As Integer
    Private FormNameParam As String

    Private YearTypeValue As Integer
    Private VisibleValue As Boolean = True
    Private ShowDayValue As Boolean = True
    Private ShowMonthValue As Boolean = True
    Private ShowYearValue As Boolean = True
    Private SubmitValue As Boolean = False

    Private LangData As DataTable
    Private CultureString As String = "en-US"

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As HttpApplication
        Get
            Return Context.ApplicationInstance
        End Get
    End Property

    Public Property ShowDay() As Boolean
        Get
            Return ShowDayValue
        End Get
        Set(ByVal Value As Boolean)
            ShowDayValue = Value
        End Set
    End Property
    Public Property ShowMonth() As Boolean
        Get
            Return ShowMonthValue
        End Get
        Set(ByVal Value As Boolean)
            ShowMonthValue = Value
        End Set
    End Property
    Public Property ShowYear() As Boolean
        Get
            Return ShowYearValue
        End Get
        Set(ByVal Value As Boolean)
            ShowYearValue = Value
        End Set
    End Property
    ''' <summary>
    ''' Shadows the base Visible, so setting it to False does not stop rendering; instead, each
    ''' select gets a disabled attribute.
    ''' </summary>
    Public Shadows Property Visible() As Boolean
        Get
            Return VisibleValue
        End Get
        Set(ByVal Value As Boolean)
            VisibleValue = Value
        End Set
    End Property
    ''' <summary>
    ''' When True, each select gets onchange="submit()", so changing any list posts the form back.
    ''' </summary>
    Public Property Submit() As Boolean
        Get
            Return SubmitValue
        End Get
        Set(ByVal Value As Boolean)
            SubmitValue = Value
        End Set
    End Property
    ''' <summary>
    ''' Becomes the prefix of each select name; Nothing concatenates as empty, giving names such as
    ''' "_Day".
    ''' </summary>
    Public Property FormName() As String
        Get
            Return FormNameParam
        End Get
        Set(ByVal Value As String)
            FormNameParam = Value
        End Set
    End Property
    ''' <summary>
    ''' 0 starts the list 100 years back, a positive N starts it N years back, and a negative value
    ''' starts it at the current year.
    ''' </summary>
    Public Property StartYear() As Integer
        Get
            Return (StYear)
        End Get
        Set(ByVal Value As Integer)
            StYear = Value
        End Set
    End Property
    ''' <summary>
    ''' 0 ends the list at the current year, and any other value is added to it, so a negative value
    ''' ends the list earlier.
    ''' </summary>
    Public Property EndYear() As Integer
        Get
            Return (EnYear)
        End Get
        Set(ByVal Value As Integer)
            EnYear = Value
        End Set
    End Property
    ''' <summary>
    ''' Holds a value from 1 to 31 to preselect; anything else matches no option, so the caption
    ''' option stays first and shown.
    ''' </summary>
    Public Property SelectedDay() As Integer
        Get
            Return (SelDay)
        End Get
        Set(ByVal Value As Integer)
            SelDay = Value
        End Set
    End Property
    Public Property SelectedMonth() As Integer
        Get
            Return (SelMonth)
        End Get
        Set(ByVal Value As Integer)
            SelMonth = Value
        End Set
    End Property
    Public Property SelectedYear() As Integer
        Get
            Return (SelYear)
        End Get
        Set(ByVal Value As Integer)
            SelYear = Value
        End Set
    End Property
    ''' <summary>
    ''' Forms the column name "lang" plus this number, which Page_Load1 uses to read captions from
    ''' Lang_Data.
    ''' </summary>
    Public Property LangID() As Integer
        Get
            Return (LangIDValue)
        End Get
        Set(ByVal Value As Integer)
            LangIDValue = Value
        End Set
    End Property
    Public Property YearType() As Integer
        Get
            Return (YearTypeValue)
        End Get
        Set(ByVal Value As Integer)
            YearTypeValue = Value
        End Set
    End Property
    ''' <summary>
    ''' Rows 4, 5 and 6 of this table supply the day, month and year captions, so it needs at least
    ''' seven rows and the matching "lang" column.
    ''' </summary>
    Public Property Lang_Data() As DataTable
        Get
            Return (LangData)
        End Get
        Set(ByVal Value As DataTable)
            LangData = Value
        End Set
    End Property
    ''' <summary>
    ''' Sets the culture name used for month names and year text; Nothing falls back to en-US with
    ''' fixed English names.
    ''' </summary>
    Public Property Culture() As String
        Get
            Return (CultureString)
        End Get
        Set(ByVal Value As String)
            CultureString = Value
        End Set
    End Property

    Protected Sub Page_Load1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cultureInfo As CultureInfo
        Dim html As String = ""
        Dim month(11) As String
        Dim TempVisible As String = ""
        Dim TempSubmit As String = ""
        Dim i As Integer
        Dim cultureprovider As System.Globalization.CultureInfo
        Dim thedate As DateTime
        Dim Jan As DateTime = New DateTime(2011, 1, 1, 0, 0, 0)
        Dim Feb As DateTime = New DateTime(2011, 2, 1, 0, 0, 0)
        Dim Mar As DateTime = New DateTime(2011, 3, 1, 0, 0, 0)
        Dim Apr As DateTime = New DateTime(2011, 4, 1, 0, 0, 0)
        Dim May As DateTime = New DateTime(2011, 5, 1, 0, 0, 0)
        Dim Jun As DateTime = New DateTime(2011, 6, 1, 0, 0, 0)
        Dim Jul As DateTime = New DateTime(2011, 7, 1, 0, 0, 0)
        Dim Aug As DateTime = New DateTime(2011, 8, 1, 0, 0, 0)
        Dim Sep As DateTime = New DateTime(2011, 9, 1, 0, 0, 0)
        Dim Oct As DateTime = New DateTime(2011, 10, 1, 0, 0, 0)
        Dim Nov As DateTime = New DateTime(2011, 11, 1, 0, 0, 0)
        Dim Dec As DateTime = New DateTime(2011, 12, 1, 0, 0, 0)

        Dim monthTitle As String
        Dim language As String
        Dim dayCaption, monthCaption, yearCaption As String

        If VisibleValue = False Then
            TempVisible = "disabled"
        End If

        If SubmitValue = True Then
            TempSubmit = "onchange=""submit()"""
        End If

        language = "lang" & LangIDValue.ToString

        Dim currculture As String = "en-US"
        If (CultureString IsNot Nothing) Then
            currculture = CultureString
        End If

        ' An unrecognized culture name makes the CultureInfo constructor throw here, before any
        ' markup is built.
        cultureInfo = New CultureInfo(currculture)

        If (CultureString IsNot Nothing) Then


            ' Formats the first day of each month of a fixed year with "MMMM" to get the culture's
            ' full month names, then joins them with commas for the split below.
            monthTitle = Jan.ToString("MMMM", cultureInfo) & "," & Feb.ToString("MMMM", cultureInfo) & "," & Mar.ToString("MMMM", cultureInfo) & "," & Apr.ToString("MMMM", cultureInfo) & "," & May.ToString("MMMM", cultureInfo) & _
            "," & Jun.ToString("MMMM", cultureInfo) & "," & Jul.ToString("MMMM", cultureInfo) & "," & Aug.ToString("MMMM", cultureInfo) & "," & Sep.ToString("MMMM", cultureInfo) & "," & Oct.ToString("MMMM", cultureInfo) & _
            "," & Nov.ToString("MMMM", cultureInfo) & "," & Dec.ToString("MMMM", cultureInfo)

            ' Captions come from the language table only on this branch; when Culture is Nothing,
            ' the table is ignored.
            If (LangData IsNot Nothing) Then
                dayCaption = "--" + LangData.Rows(4)(language) + "--"
                monthCaption = "--" + LangData.Rows(5)(language) + "--"
                yearCaption = "--" + LangData.Rows(6)(language) + "--"
            Else
                dayCaption = "--Day--"
                monthCaption = "--Month--"
                yearCaption = "--Year--"
            End If

        Else
            monthTitle = "January,February,March,April,May,June,July,August,September,October,November,December"
            dayCaption = "--Day--"
            monthCaption = "--Month--"
            yearCaption = "--Year--"
        End If

        ' Twelve comma-joined names split back into the array that the month loop indexes from
        ' zero.
        month = monthTitle.Split(","c)
        If (ShowDayValue = True) Then
            html += "<select name=""" & FormNameParam & "_Day"" " & TempVisible & " " & TempSubmit & "><option value="""">" & dayCaption
            ' Always offers 31 days whatever month is chosen, and the option value is the plain
            ' day number.
            For i = 1 To 31
                html += "<option value=""" & i & """"
                If SelDay = i Then html += " selected"
                html += ">" & i
            Next
            html += "</select>"

        End If

        If (ShowMonthValue = True) Then
            html += "<select name=""" & FormNameParam & "_Month"" " & TempVisible & " " & TempSubmit & "><option value="""">" & monthCaption
            ' Option values run from 1, while the text comes from the zero-based array, so value 1
            ' shows month(0).
            For i = 1 To month.Length
                html += "<option value=""" & i & """"
                If SelMonth = i Then html += " selected"
                html += ">" & month(i - 1)
            Next
            html += "</select>"
        End If

        ' The invariant culture keeps the "yyyy" text as plain digits, so CInt can parse it
        ' whatever culture is set.
        cultureprovider = CultureInfo.InvariantCulture

        ' For example, in 2024 a StartYear of 0 gives 1924, 18 gives 2006 and -1 gives 2024;
        ' afterwards, the StartYear getter returns this absolute year.
        If StYear = 0 Then
            StYear = CInt(Date.Now().ToString("yyyy", cultureprovider)) - 100
        ElseIf StYear > 0 Then
            StYear = CInt(Date.Now().ToString("yyyy", cultureprovider)) - StYear
        Else
            StYear = CInt(Date.Now().ToString("yyyy", cultureprovider))
        End If

        ' For example, in 2024 an EndYear of 0 gives 2024 and 5 gives 2029; if EnYear ends up
        ' below StYear, the loop below emits no year options.
        If EnYear = 0 Then
            EnYear = CInt(Date.Now().ToString("yyyy", cultureprovider))
        Else
            EnYear = CInt(Date.Now().ToString("yyyy", cultureprovider)) + EnYear
        End If

        If ShowYearValue = True Then
            html += "<select name=""" & FormNameParam & "_Year"" " & TempVisible & " " & TempSubmit & "><option value="""">" & yearCaption
            ' Each option value is the integer year, while its text is that year's January 1
            ' formatted in the chosen culture, so a culture with another default calendar can show
            ' a different number.
            For i = StYear To EnYear
                html += "<option value=""" & i & """"
                If SelYear = i Then html += " selected"
                ' The DateTime constructor requires a year from 1 to 9999, so offsets that push
                ' the range outside it throw here.
                thedate = New DateTime(i, 1, 1)
                html += ">" & thedate.ToString("yyyy", cultureInfo)
            Next
            html += "</select>"
        End If

        DateText.InnerHtml = html

    End Sub
End Class
