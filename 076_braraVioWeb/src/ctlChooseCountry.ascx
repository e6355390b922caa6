<%@ Control Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.ctlChooseCountry" %>
<telerik:RadScriptManager ID="scriptManager1" runat="server" />
<telerik:RadStyleSheetManager ID="cssManager1" runat="server" />
<telerik:RadAjaxManager ID="ajaxManager1" runat="server" />
<telerik:RadAjaxLoadingPanel ID="loading1" runat="server" />
<telerik:RadScriptBlock ID="scripts1" runat="server" />
<asp:LinkButton ID="btnSearch" runat="server" Text="Suchen" />
<asp:Panel ID="pnlFilter" runat="server" />
<telerik:RadTextBox ID="txtGerman" runat="server" />
<telerik:RadTextBox ID="txtInternational" runat="server" />
<telerik:RadTextBox ID="txtShort" runat="server" />
<asp:Panel ID="pnlGrid" runat="server" />
<telerik:RadGrid ID="gvCountries" runat="server"><MasterTableView DataKeyNames="Short" /></telerik:RadGrid>
<asp:Button ID="btnOk" runat="server" Text="OK" />
<asp:Button ID="btnCancel" runat="server" Text="Abbrechen" />
