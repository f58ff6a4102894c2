<%@ Page Language="C#" AutoEventWireup="false" Inherits="UseToolBar.Login" %>
<html>
<body>
<form id="Form1" method="post" runat="server">
  <asp:Label id="Label3" runat="server">Please sign in</asp:Label><br />
  <asp:Label id="Label1" runat="server">Name:</asp:Label>
  <asp:TextBox id="TextBoxUserName" runat="server" /><br />
  <asp:Label id="Label2" runat="server">Password:</asp:Label>
  <asp:TextBox id="TextBoxPassword" runat="server" TextMode="Password" /><br />
  <asp:Button id="ButtonLogin" runat="server" Text="Login" />
  <asp:Label id="LabelLoginError" runat="server" />
</form>
</body>
</html>
