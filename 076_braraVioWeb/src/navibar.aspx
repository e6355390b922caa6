<%@ Page Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.navibar" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>braraVio Web</title></head>
<body>
<form id="form1" runat="server">
<telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
<telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" />
<telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
<telerik:RadPanelBar ID="radPanel1" runat="server" />
<telerik:RadContextMenu ID="radContext1" runat="server">
  <Targets><telerik:ContextMenuControlTarget ControlID="radPanel1" /></Targets>
  <Items>
    <telerik:RadMenuItem Text="Große Symbole" Value="big" />
    <telerik:RadMenuItem Text="Kleine Symbole" Value="small" />
  </Items>
</telerik:RadContextMenu>
</form>
</body>
</html>
