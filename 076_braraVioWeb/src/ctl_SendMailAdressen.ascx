<%@ Control Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.ctl_SendMailAdressen" %>
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:Label ID="lblNotice" runat="server" />
<telerik:RadGrid ID="gvProcesses" runat="server">
  <MasterTableView DataKeyNames="recordoid" />
</telerik:RadGrid>
<asp:Panel ID="pnlNew" runat="server" />
<telerik:RadTextBox ID="txtProcessSubject" runat="server" />
<asp:Label ID="lblSubject" runat="server" />
<telerik:RadTextBox ID="txtSubject" runat="server" />
<asp:Label ID="lblMessage" runat="server" />
<telerik:RadTextBox ID="txtMessage" runat="server" />
<asp:Button ID="btnOk" runat="server" Text="OK" />
<asp:Button ID="btnCancel" runat="server" Text="Abbrechen" />
