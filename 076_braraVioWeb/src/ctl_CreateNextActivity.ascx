<%@ Control Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.ctl_CreateNextActivity" %>
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:Label ID="lblNotice" runat="server" />
<asp:Label ID="lblType" runat="server" />
<telerik:RadComboBox ID="cboType" runat="server" DataTextField="value" DataValueField="value" />
<asp:Label ID="lblSubject" runat="server" />
<telerik:RadTextBox ID="txtSubject" runat="server" />
<asp:Label ID="lblDate" runat="server" />
<telerik:RadDateTimePicker ID="dtDate" runat="server" />
<asp:Label ID="lblRuntime" runat="server" />
<telerik:RadTimePicker ID="dtRuntime" runat="server" />
<asp:Label ID="lblPriority" runat="server" />
<telerik:RadComboBox ID="cboPriority" runat="server" DataTextField="value" DataValueField="value" />
<asp:Label ID="lblResponsible" runat="server" />
<telerik:RadComboBox ID="cboResponsible" runat="server" DataTextField="text" DataValueField="value" />
<asp:Button ID="btnOk" runat="server" Text="OK" />
<asp:Button ID="btnCancel" runat="server" Text="Abbrechen" />
