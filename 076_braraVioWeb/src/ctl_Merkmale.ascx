<%@ Control Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.ctl_Merkmale" %>
<telerik:RadScriptManager ID="scriptManager1" runat="server" />
<telerik:RadStyleSheetManager ID="cssManager1" runat="server" />
<telerik:RadSkinManager ID="skinManager1" runat="server" />
<telerik:RadAjaxManager ID="ajaxManager1" runat="server" />
<telerik:RadAjaxLoadingPanel ID="loadingPanel1" runat="server" />
<asp:Panel ID="pnlGroup" runat="server" />
<asp:Label ID="lblGroup" runat="server" />
<telerik:RadComboBox ID="cboGroup" runat="server" DataTextField="Group" DataValueField="RecordOID" />
<asp:Panel ID="pnlAttributes" runat="server" />
<asp:Label ID="lblAttributes" runat="server" />
<telerik:RadListBox ID="lstAttributes" runat="server" DataTextField="Attribute" DataValueField="RecordOID" />
<asp:Panel ID="pnlValue" runat="server" />
<asp:Label ID="lblValue" runat="server" />
<telerik:RadListBox ID="lstValue" runat="server" DataTextField="Value" DataValueField="ID" />
<asp:Panel ID="pnlRange" runat="server" />
<asp:Label ID="lblFrom" runat="server" />
<telerik:RadDatePicker ID="dtStart" runat="server" />
<asp:Label ID="lblTo" runat="server" />
<telerik:RadDatePicker ID="dtTo" runat="server" />
<asp:Panel ID="pnlMemo" runat="server" />
<asp:Label ID="lblMemo" runat="server" />
<telerik:RadTextBox ID="txtMemo" runat="server" />
<asp:CheckBox ID="chkAllMarked" runat="server" />
<asp:Panel ID="pnlButtons" runat="server" />
<asp:Button ID="btnOk" runat="server" Text="OK" />
<asp:Button ID="btnCancel" runat="server" Text="Abbrechen" />
