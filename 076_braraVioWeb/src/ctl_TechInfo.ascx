<%@ Control Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.ctl_TechInfo" %>
<asp:Panel ID="pnlInfo" runat="server" />
<asp:Label ID="lblID" runat="server" />
<asp:Label ID="lblIDValue" runat="server" />
<asp:Label ID="lblMasterID" runat="server" />
<asp:Label ID="lblMasterIDValue" runat="server" />
<asp:Label ID="lblCreatedDate" runat="server" />
<asp:Label ID="lblCreatedDateValue" runat="server" />
<asp:Label ID="lblCreatedBy" runat="server" />
<asp:Label ID="lblCreatedByValue" runat="server" />
<asp:Label ID="lblModifyDate" runat="server" />
<asp:Label ID="lblModifyDateValue" runat="server" />
<asp:Label ID="lblModifyBy" runat="server" />
<asp:Label ID="lblModifyByValue" runat="server" />
<asp:Label ID="lblDocCreatedDate" runat="server" />
<asp:Label ID="lblDocCreatedDateValue" runat="server" />
<asp:Label ID="lblDocModifyDate" runat="server" />
<asp:Label ID="lblDocModifyDateValue" runat="server" />
<asp:Button ID="btnClose" runat="server" Text="Schließen" />
