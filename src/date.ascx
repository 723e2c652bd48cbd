<%@ Control Inherits="UserControl_Date" CodeBehind="date.ascx.vb" AutoEventWireup="false" %>
<span id="DateText" runat="server"></span>
