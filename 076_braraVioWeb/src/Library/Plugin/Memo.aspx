<%@ Page Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.Memo" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>braraVio Web</title></head>
<body>
<form id="form1" runat="server">
<telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
<telerik:RadStyleSheetManager ID="RadStyleSheetManager1" runat="server" />
<telerik:RadAjaxManager ID="ajaxManager1" runat="server" />
<asp:Panel ID="Panel1" runat="server" />
<asp:Label ID="lblHeader" runat="server" />
<asp:TextBox ID="txtMemo" runat="server" />
<asp:Button ID="btnSave" runat="server" Text="Speichern" />
<asp:Button ID="btnClose" runat="server" Text="Schließen" />
</form>
</body>
</html>
