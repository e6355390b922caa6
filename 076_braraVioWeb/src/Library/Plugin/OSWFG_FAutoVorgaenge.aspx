<%@ Page Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.OSWFG_FAutoVorgaenge" %>
<%@ Register Src="~/ctl_OSWFG_FAutoVorgaenge.ascx" TagPrefix="uc" TagName="ctl_OSWFG_FAutoVorgaenge" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>braraVio Web</title></head>
<body>
<form id="form1" runat="server">
<uc:ctl_OSWFG_FAutoVorgaenge ID="oswfg1" runat="server" />
</form>
</body>
</html>
