<%@ Page Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.generateFrames" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>braraVio Web</title></head>
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<asp:Panel ID="pnlFrames" runat="server"><asp:Label ID="lblPlaceHolder" runat="server" /></asp:Panel>
</form>
</body>
</html>
