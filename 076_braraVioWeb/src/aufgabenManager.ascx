<%@ Control Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.AufgabenManager" %>
<asp:ScriptManager ID="scriptManager1" runat="server" />
<telerik:RadAjaxManager ID="ajaxManager1" runat="server" />
<telerik:RadSplitter ID="splitter" runat="server" />
<telerik:RadPane ID="paneToolbar" runat="server" />
<telerik:RadToolBar ID="tbTools" runat="server" />
<telerik:RadPane ID="paneGrid" runat="server" />
<telerik:RadGrid ID="gvTasks" runat="server" />
<telerik:RadSplitBar ID="RadSplitBar1" runat="server" />
<telerik:RadPane ID="paneDetails" runat="server" />
<asp:DetailsView ID="taskDetails" runat="server" />
