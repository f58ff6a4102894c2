<%@ Page Language="C#" AutoEventWireup="false" Inherits="UseToolBar.WebForm2" %>
<%@ Register TagPrefix="ie" Namespace="Microsoft.Web.UI.WebControls" Assembly="Microsoft.Web.UI.WebControls" %>
<html>
<body>
<form id="Form1" method="post" runat="server">
  <asp:Label id="LabelWhatsHappening" runat="server" />
  <ie:Toolbar id="AdministratorsToolbar" runat="server" Visible="false" />
  <ie:Toolbar id="UsersToolbar" runat="server" Visible="false" />
</form>
</body>
</html>
