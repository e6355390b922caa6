<%@ Page Language="C#" AutoEventWireup="false" Inherits="braraVio.Web._Default" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>braraVio Web</title></head>
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
</form>
</body>
</html>
