<%@ Control Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.ctl_CopyAddressToClipboard" %>
<asp:TextBox ID="txtCopy" runat="server" />
<asp:Button ID="btnOk" runat="server" Text="OK" />
<asp:Button ID="btnCancel" runat="server" Text="Abbrechen" />
