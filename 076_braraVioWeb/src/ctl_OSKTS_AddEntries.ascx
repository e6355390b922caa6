<%@ Control Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.ctl_OSKTS_AddEntries" %>
<telerik:RadScriptManager ID="scriptManager1" runat="server" />
<telerik:RadStyleSheetManager ID="cssManager1" runat="server" />
<telerik:RadSkinManager ID="skinManager1" runat="server" />
<telerik:RadAjaxManager ID="ajaxManager1" runat="server" />
<telerik:RadListBox ID="lbUsers" runat="server" DataTextField="Text" DataValueField="Name" />
<asp:Button ID="btnOk" runat="server" Text="OK" />
<asp:Button ID="btnCancel" runat="server" Text="Abbrechen" />
