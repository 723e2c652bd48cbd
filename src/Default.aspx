<%@ Page AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="Date" Src="date.ascx" %>
<!DOCTYPE html>
<html>
<head><title>Date control</title></head>
<body>
<form runat="server">
  <p>Date of birth:
    <uc:Date id="Birth" runat="server" FormName="Birth" Culture="fr-FR"
      SelectedDay="14" SelectedMonth="7" SelectedYear="1990" StartYear="60" EndYear="-18" />
  </p>
  <input type="submit" value="Send">
</form>
</body>
</html>
