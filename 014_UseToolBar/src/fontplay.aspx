<%@ Page Language="C#" AutoEventWireup="false" Inherits="UseToolBar.WebForm1" %>
<%@ Register TagPrefix="ie" Namespace="Microsoft.Web.UI.WebControls" Assembly="Microsoft.Web.UI.WebControls" %>
<html>
<body>
<form id="Form1" method="post" runat="server">
  <ie:Toolbar id="OptionsToolbar" runat="server" AutoPostBack="true">
    <ie:ToolbarLabel Text="Text:" />
    <ie:ToolbarTextBox ID="FontText" />
    <ie:ToolbarSeparator />
    <ie:ToolbarCheckGroup ID="Size">
      <ie:ToolbarCheckButton Text="Large" />
      <ie:ToolbarCheckButton Text="Medium" Selected="true" />
      <ie:ToolbarCheckButton Text="Small" />
    </ie:ToolbarCheckGroup>
    <ie:ToolbarSeparator />
    <ie:ToolbarCheckButton ID="Bold" Text="Bold" />
    <ie:ToolbarCheckButton ID="Italic" Text="Italic" />
    <ie:ToolbarCheckButton ID="Underline" Text="Underline" />
    <ie:ToolbarSeparator />
    <ie:ToolbarLabel Text="Colour:" />
    <ie:ToolbarDropDownList ID="Colour">
      <asp:ListItem>Black</asp:ListItem>
      <asp:ListItem>Red</asp:ListItem>
      <asp:ListItem>Blue</asp:ListItem>
      <asp:ListItem>Green</asp:ListItem>
    </ie:ToolbarDropDownList>
    <ie:ToolbarButton ID="GoToMainPage" Text="Main Page" />
  </ie:Toolbar>
</form>
</body>
</html>
