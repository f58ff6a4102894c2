<%@ Application Inherits="UseToolBar.Global" %>
