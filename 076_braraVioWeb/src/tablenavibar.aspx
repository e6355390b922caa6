<%@ Page Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.tablenavibar" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>braraVio Web</title></head>
<body>
<form id="form1" runat="server">
<telerik:RadScriptManager ID="myScriptManager" runat="server" />
<telerik:RadStyleSheetManager ID="myCssManager" runat="server" />
<telerik:RadAjaxManager ID="ajaxManager1" runat="server" />
<asp:HiddenField ID="selectedTable" runat="server" />
<div style="display:none">
  <asp:Button ID="btnUpdateIndex" runat="server" Text="Index" />
  <asp:Button ID="btnUpdateButtons" runat="server" Text="Schaltflächen" />
</div>
<asp:Panel ID="pnlNavi" runat="server">
  <telerik:RadToolBar ID="tbBraravio" runat="server">
    <Items>
      <telerik:RadToolBarButton CommandName="lnkNavi_First" Text="|&lt;" ToolTip="Erster Datensatz" />
      <telerik:RadToolBarButton CommandName="lnkNavi_10Up" Text="&lt;&lt;" ToolTip="10 zurück" />
      <telerik:RadToolBarButton CommandName="lnkNavi_1Up" Text="&lt;" ToolTip="Vorheriger Datensatz" />
      <telerik:RadToolBarButton CommandName="lnkNavi_1Down" Text="&gt;" ToolTip="Nächster Datensatz" />
      <telerik:RadToolBarButton CommandName="lnkNavi_10Down" Text="&gt;&gt;" ToolTip="10 vor" />
      <telerik:RadToolBarButton CommandName="lnkNavi_Last" Text="&gt;|" ToolTip="Letzter Datensatz" />
      <telerik:RadToolBarButton CommandName="lnkNewDS" Text="Neu" />
      <telerik:RadToolBarButton CommandName="lnkSaveDS" Text="Speichern" />
      <telerik:RadToolBarButton CommandName="lnkDelDS" Text="Löschen" />
      <telerik:RadToolBarButton CommandName="lnkMarkDS" Text="Markieren" />
      <telerik:RadToolBarButton CommandName="lnkShowAll" Text="Alle" CheckOnClick="true" />
      <telerik:RadToolBarButton CommandName="lnkShowMarked" Text="Markierte" CheckOnClick="true" />
      <telerik:RadToolBarButton CommandName="lnkShowNotMarked" Text="Nicht markierte" CheckOnClick="true" />
      <telerik:RadToolBarButton CommandName="Index">
        <ItemTemplate><asp:DropDownList ID="cboIndex" runat="server" AutoPostBack="true" /></ItemTemplate>
      </telerik:RadToolBarButton>
      <telerik:RadToolBarButton CommandName="SearchText">
        <ItemTemplate><telerik:RadTextBox ID="txtSearch" runat="server" /></ItemTemplate>
      </telerik:RadToolBarButton>
      <telerik:RadToolBarButton CommandName="Search" Text="Suchen" />
      <telerik:RadToolBarButton CommandName="Tenants">
        <ItemTemplate><asp:DropDownList ID="cboTenants" runat="server" AutoPostBack="true" /></ItemTemplate>
      </telerik:RadToolBarButton>
      <telerik:RadToolBarButton CommandName="SwitchShowTenants" Text="Alle Mandanten" CheckOnClick="true" />
      <telerik:RadToolBarButton CommandName="MarkAssistent" Text="Markierungsassistent" />
      <telerik:RadToolBarButton CommandName="Calendar" Text="Kalender" />
      <telerik:RadToolBarButton CommandName="Alarmlist" Text="Alarmliste" />
      <telerik:RadToolBarButton CommandName="TechInfo" Text="Info" />
    </Items>
  </telerik:RadToolBar>
</asp:Panel>
</form>
</body>
</html>
