<%@ Page Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.generateFramePage" %>
<!DOCTYPE html>
<html id="htmler" runat="server">
<head runat="server"><title>braraVio Web</title>
<script type="text/javascript" src="Library/Scripts/jquery-1.10.2.min.js"></script>
<script type="text/javascript" src="Library/Scripts/braraVioWeb.js"></script>
</head>
<body id="bodyElement" runat="server">
<form id="FormPage" runat="server">
<telerik:RadScriptManager ID="myScriptManager" runat="server" />
<telerik:RadStyleSheetManager ID="cssManager" runat="server" />
<telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
<asp:HiddenField ID="FormDefaultHeight" runat="server" />
<asp:HiddenField ID="FlipView" runat="server" />
<asp:HiddenField ID="documentField" runat="server" />
<asp:HiddenField ID="changedFields" runat="server" />
<div style="display:none">
  <asp:Button ID="btnSaveDS" runat="server" Text="Speichern" />
  <asp:Button ID="btnNewDS" runat="server" Text="Neu" />
  <asp:Button ID="btnMarkDS" runat="server" Text="Markieren" />
  <asp:Button ID="btnDelDS" runat="server" Text="Löschen" />
  <asp:Button ID="delDocument" runat="server" Text="Dokument löschen" />
</div>
<asp:Panel ID="pnlPageTitle" runat="server">
  <table><tr>
    <td><asp:ImageButton ID="btnImgTenant" runat="server" ImageUrl="Library/Images/braraVio/Mandanten16.png" AlternateText="Mandanten" OnClientClick="return false;" />
        <asp:ImageButton ID="btnImgMark" runat="server" ImageUrl="Library/Images/Icons/marked.gif" AlternateText="Markieren" /></td>
    <td id="tdTitle" runat="server"><asp:Label ID="lblPageTitle" runat="server" /></td>
  </tr></table>
</asp:Panel>
<telerik:RadContextMenu ID="menuTenants" runat="server">
  <Items>
    <telerik:RadMenuItem Text="Alle Mandanten" Value="AllTenants" />
    <telerik:RadMenuItem Text="Neue Datensätze in diesem Mandanten" Value="NewTenants" />
    <telerik:RadMenuItem IsSeparator="true" />
    <telerik:RadMenuItem Text="Mandanten" Value="Tenants" Enabled="false" />
  </Items>
</telerik:RadContextMenu>
<asp:Panel ID="pnlExport" runat="server">
  <asp:ImageButton ID="gridBtnPdfImg" runat="server" AlternateText="PDF" CommandArgument="pdf" />
  <asp:ImageButton ID="gridBtnExcelImg" runat="server" AlternateText="Excel" CommandArgument="xls" />
  <asp:ImageButton ID="gridBtnCsvImg" runat="server" AlternateText="CSV" CommandArgument="csv" />
</asp:Panel>
<telerik:RadMenu ID="RadMenu1" runat="server" />
<asp:PlaceHolder ID="plcHolder" runat="server" />
<telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server"><asp:Image ID="imgLoading" runat="server" AlternateText="" /></telerik:RadAjaxLoadingPanel>
<telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel2" runat="server" />
<telerik:RadContextMenu ID="menuPage" runat="server">
  <Items>
    <telerik:RadMenuItem Text="Neu" Value="new" />
    <telerik:RadMenuItem Text="Speichern" Value="save" />
    <telerik:RadMenuItem Text="Speichern und neu" Value="savenew" />
    <telerik:RadMenuItem Text="Kopieren" Value="copy" />
    <telerik:RadMenuItem IsSeparator="true" />
    <telerik:RadMenuItem Text="Löschen" Value="delete" />
    <telerik:RadMenuItem Text="Detaildatensatz löschen" Value="deletedetail" />
    <telerik:RadMenuItem Text="Wiederherstellen" Value="undelete" Visible="false" />
    <telerik:RadMenuItem Text="Markieren" Value="mark" />
    <telerik:RadMenuItem Text="Aufgabe erstellen" Value="createtask" />
  </Items>
</telerik:RadContextMenu>
<telerik:RadContextMenu ID="menuNewDocument" runat="server" />
<telerik:RadContextMenu ID="menuExistingDocument" runat="server" />
<asp:Panel ID="pnlPage" runat="server" />
<asp:Panel ID="pnlList" runat="server">
  <telerik:RadGrid ID="radList" runat="server" />
</asp:Panel>
</form>
</body>
</html>
