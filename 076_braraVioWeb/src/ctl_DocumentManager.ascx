<%@ Control Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.ctl_DocumentManager" %>
<telerik:RadScriptManager ID="scriptManager1" runat="server" />
<telerik:RadStyleSheetManager ID="cssManager1" runat="server" />
<asp:Panel ID="pnlUrl" runat="server" />
<telerik:RadTextBox ID="txtUrl" runat="server" />
<asp:Button ID="btnSubmitUrl" runat="server" Text="Verknüpfen" />
<asp:Panel ID="pnlDocument" runat="server" />
<input type="file" id="inputFile" runat="server" />
<asp:Button ID="btnUpload" runat="server" Text="Hochladen" />
<telerik:RadProgressManager ID="radProgressManager1" runat="server" />
<telerik:RadProgressArea ID="radProgressArea1" runat="server" />
