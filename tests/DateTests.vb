''' <summary>
''' The control as its markup makes it: a derived class that holds the DateText element and raises
''' Load, as the class ASP.NET compiles from date.ascx does.
''' </summary>
Public Class DateUnderTest
    Inherits UserControl_Date

    ''' <summary>
    ''' Setting FormName to Birth makes every select the control writes carry a name that starts
    ''' with Birth_, which SelectOf and the name patterns below rely on.
    ''' </summary>
    Public Sub New()
        DateText = New HtmlGenericControl("span")
        FormName = "Birth"
    End Sub

    ''' <summary>
    ''' Calls the protected OnLoad directly, as the page would, and returns the markup the control
    ''' wrote into DateText's InnerHtml.
    ''' </summary>
    Public Function RaiseLoad() As String
        OnLoad(EventArgs.Empty)
        Return DateText.InnerHtml
    End Function
End Class

Public Class DateTests
    ''' <summary>
    ''' The current year is read once per test instance, so expected years are built from the same
    ''' base that the control offsets from.
    ''' </summary>
    Private ReadOnly Year As Integer = Date.Now.Year

    ' The select named Birth_ and the part, up to its closing tag.
    Private Shared Function SelectOf(html As String, part As String) As String
        ' The lazy .*? stops at the first closing tag, so only the named select is returned;
        ' Match.Value is an empty string when there is no such select.
        Return Regex.Match(html, "<select name=""Birth_" & part & """.*?</select>").Value
    End Function

    <Fact>
    Public Sub DateFieldsCarryTheirNamesCaptionsAndSelection()
        Dim html = New DateUnderTest With {.SelectedDay = 14, .SelectedMonth = 7, .SelectedYear = Year - 30}.RaiseLoad()
        Dim days = SelectOf(html, "Day")
        ' The two spaces after the name attribute are where the disabled and onchange attributes
        ' go; with neither set, both spaces still appear.
        Assert.StartsWith("<select name=""Birth_Day""  ><option value="""">--Day--<option value=""1"">1<", days)
        Assert.EndsWith("<option value=""31"">31</select>", days)
        Assert.Contains("<option value=""14"" selected>14<", days)
        Dim months = SelectOf(html, "Month")
        Assert.Contains("<option value="""">--Month--<option value=""1"">January<", months)
        Assert.Contains("<option value=""7"" selected>July<", months)
        Assert.EndsWith("<option value=""12"">December</select>", months)
        Dim years = SelectOf(html, "Year")
        Assert.Contains("<option value="""">--Year--<", years)
        Assert.Contains("<option value=""" & (Year - 30) & """ selected>" & (Year - 30) & "<", years)
        ' Exactly one option in each of the three selects is marked selected, and a control with
        ' no selection marks none.
        Assert.Equal(3, Regex.Matches(html, "selected").Count)
        Assert.DoesNotContain("selected", New DateUnderTest().RaiseLoad())
    End Sub

    <Fact>
    Public Sub YearRangeTurnsOffsetsIntoYears()
        ' StartYear counts years back and EndYear counts years forward; after Load the properties
        ' hold absolute years.
        Dim control = New DateUnderTest With {.StartYear = 18, .EndYear = 5}
        Dim years = SelectOf(control.RaiseLoad(), "Year")
        Assert.Equal(Year - 18, control.StartYear)
        Assert.Equal(Year + 5, control.EndYear)
        Assert.Contains("<option value="""">--Year--<option value=""" & (Year - 18) & """>", years)
        Assert.EndsWith("<option value=""" & (Year + 5) & """>" & (Year + 5) & "</select>", years)
        ' One caption option plus the current year, 18 years back and 5 years forward, gives 25
        ' options.
        Assert.Equal(1 + 18 + 5 + 1, Regex.Matches(years, "<option").Count)
    End Sub

    ''' <summary>
    ''' Case one: start 0 becomes a hundred years back and end 0 becomes this year, so there are 1 +
    ''' 100 + 1 = 102 options. Case two: start -7 becomes this year and end 3 becomes three years
    ''' ahead, so there are 1 + 3 + 1 = 5 options.
    ''' </summary>
    <Theory>
    <InlineData(0, 0, -100, 0)>
    <InlineData(-7, 3, 0, 3)>
    Public Sub YearOffsetsZeroAndNegative(start As Integer, [end] As Integer, startFromNow As Integer, endFromNow As Integer)
        Dim control = New DateUnderTest With {.StartYear = start, .EndYear = [end]}
        Dim years = SelectOf(control.RaiseLoad(), "Year")
        Assert.Equal(Year + startFromNow, control.StartYear)
        Assert.Equal(Year + endFromNow, control.EndYear)
        Assert.Equal(1 + endFromNow - startFromNow + 1, Regex.Matches(years, "<option").Count)
    End Sub

    <Fact>
    Public Sub YearEndBeforeStartLeavesTheCaptionAlone()
        ' When the end falls before the start, no year options are written and only the caption
        ' remains.
        Dim html = New DateUnderTest With {.StartYear = -1, .EndYear = -5}.RaiseLoad()
        Assert.Equal("<select name=""Birth_Year""  ><option value="""">--Year--</select>", SelectOf(html, "Year"))
    End Sub

    <Fact>
    Public Sub CultureNamesTheMonths()
        Dim months = SelectOf(New DateUnderTest With {.Culture = "fr-FR"}.RaiseLoad(), "Month")
        Assert.Contains("<option value=""1"">janvier<option value=""2"">février<", months)
        Assert.EndsWith("<option value=""12"">décembre</select>", months)
    End Sub

    <Fact>
    Public Sub CultureCalendarCaptionsTheYearsButNotTheirValues()
        Dim years = SelectOf(New DateUnderTest With {.Culture = "th-TH", .StartYear = -1}.RaiseLoad(), "Year")
        ' The Thai Buddhist calendar shows 543 added to the year in the caption, but the posted
        ' value stays the Gregorian year.
        Assert.Contains("<option value=""" & Year & """>" & (Year + 543) & "</select>", years)
    End Sub

    <Fact>
    Public Sub CultureUnknownThrows()
        ' ThrowsAny also accepts exceptions derived from ArgumentException, such as the
        ' culture-not-found exception.
        Assert.ThrowsAny(Of ArgumentException)(Function() New DateUnderTest With {.Culture = "xx-NOPE"}.RaiseLoad())
    End Sub

    ''' <summary>
    ''' The test expects LangID 2 to pick column lang2 and rows four to six to hold the Day, Month
    ''' and Year captions; the other rows are blank fillers.
    ''' </summary>
    Private Shared Function LanguageTable() As DataTable
        Dim table As New DataTable()
        table.Columns.Add("lang1")
        table.Columns.Add("lang2")
        For Each caption In {"", "", "", "", "Jour", "Mois", "Année"}
            table.Rows.Add("x", caption)
        Next
        Return table
    End Function

    <Fact>
    Public Sub LanguageTableGivesTheCaptions()
        Dim html = New DateUnderTest With {.Culture = "fr-FR", .Lang_Data = LanguageTable(), .LangID = 2}.RaiseLoad()
        Assert.Contains("<option value="""">--Jour--<option value=""1"">", SelectOf(html, "Day"))
        Assert.Contains("<option value="""">--Mois--<option value=""1"">", SelectOf(html, "Month"))
        Assert.Contains("<option value="""">--Année--<option value=""", SelectOf(html, "Year"))
    End Sub

    <Fact>
    Public Sub CultureNothingGivesEnglishMonthsAndIgnoresTheLanguageTable()
        ' With no culture, the English month names and captions appear even though a language
        ' table is supplied.
        Dim html = New DateUnderTest With {.Culture = Nothing, .Lang_Data = LanguageTable(), .LangID = 2}.RaiseLoad()
        Assert.Contains("<option value="""">--Month--<option value=""1"">January<option value=""2"">February<", html)
        Assert.Contains("<option value="""">--Day--<", html)
    End Sub

    <Theory>
    <InlineData(False, True, True, "Day")>
    <InlineData(True, False, True, "Month")>
    <InlineData(True, True, False, "Year")>
    Public Sub PartsLeaveOutTheHiddenSelect(day As Boolean, month As Boolean, year As Boolean, hidden As String)
        Dim html = New DateUnderTest With {.ShowDay = day, .ShowMonth = month, .ShowYear = year}.RaiseLoad()
        For Each part In {"Day", "Month", "Year"}
            ' SelectOf returns an empty string for a part that was not written, so only the hidden
            ' part is missing.
            Assert.Equal(part <> hidden, SelectOf(html, part) <> "")
        Next
    End Sub

    <Fact>
    Public Sub ReadOnlyDisablesEverySelectButStaysOnThePage()
        ' This Visible is the control's own property: False disables the selects, while the base
        ' Control.Visible, read through the cast, stays True.
        Dim control = New DateUnderTest With {.Visible = False}
        Dim html = control.RaiseLoad()
        Assert.Equal(3, Regex.Matches(html, "<select name=""Birth_\w+"" disabled >").Count)
        Assert.True(CType(control, System.Web.UI.Control).Visible)
        Assert.DoesNotContain("disabled", New DateUnderTest().RaiseLoad())
    End Sub

    <Fact>
    Public Sub SubmitPostsTheFormOnEveryChange()
        Dim html = New DateUnderTest With {.Submit = True}.RaiseLoad()
        ' The onchange attribute fills the space after the name, leaving two spaces before it.
        Assert.Equal(3, Regex.Matches(html, "<select name=""Birth_\w+""  onchange=""submit\(\)"">").Count)
        Assert.DoesNotContain("onchange", New DateUnderTest().RaiseLoad())
    End Sub
End Class
