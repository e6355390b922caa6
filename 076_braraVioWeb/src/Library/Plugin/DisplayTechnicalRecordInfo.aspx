<%@ Page Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.TechInfo" %>
<%@ Register Src="~/ctl_TechInfo.ascx" TagPrefix="uc" TagName="ctl_TechInfo" %>
<!DOCTYPE html>
<html>
<head runat="server"><title id="pageTitle" runat="server">Technische Informationen {0}</title></head>
<body>
<form id="form1" runat="server">
<uc:ctl_TechInfo ID="tech1" runat="server" />
</form>
</body>
</html>
