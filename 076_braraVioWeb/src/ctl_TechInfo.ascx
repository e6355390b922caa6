<%@ Control Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.ctl_TechInfo" %>
<asp:Panel ID="pnlInfo" runat="server" />
<p><asp:Label ID="lblID" runat="server" Text="ID" /> <asp:Label ID="lblIDValue" runat="server" /></p>
<p><asp:Label ID="lblMasterID" runat="server" Text="Master-ID" /> <asp:Label ID="lblMasterIDValue" runat="server" /></p>
<p><asp:Label ID="lblCreatedDate" runat="server" Text="Angelegt am" /> <asp:Label ID="lblCreatedDateValue" runat="server" /></p>
<p><asp:Label ID="lblCreatedBy" runat="server" Text="Angelegt durch" /> <asp:Label ID="lblCreatedByValue" runat="server" /></p>
<p><asp:Label ID="lblModifyDate" runat="server" Text="Geändert am" /> <asp:Label ID="lblModifyDateValue" runat="server" /></p>
<p><asp:Label ID="lblModifyBy" runat="server" Text="Geändert durch" /> <asp:Label ID="lblModifyByValue" runat="server" /></p>
<p><asp:Label ID="lblDocCreatedDate" runat="server" Text="Dokument angelegt" /> <asp:Label ID="lblDocCreatedDateValue" runat="server" /></p>
<p><asp:Label ID="lblDocModifyDate" runat="server" Text="Dokument geändert" /> <asp:Label ID="lblDocModifyDateValue" runat="server" /></p>
<asp:Button ID="btnClose" runat="server" Text="Schließen" />
