<%@ Page Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.ShowRouteDB" %>
<%@ Register Src="~/ctl_ShowRouteDB.ascx" TagPrefix="uc" TagName="ctl_ShowRouteDB" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>braraVio Web</title></head>
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<uc:ctl_ShowRouteDB ID="db1" runat="server" />
</form>
</body>
</html>
