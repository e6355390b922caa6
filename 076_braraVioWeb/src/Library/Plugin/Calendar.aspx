<%@ Page Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.calendar" %>
<%@ Register Src="~/ctl_Calendar.ascx" TagPrefix="uc" TagName="ctl_Calendar" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>braraVio Web</title></head>
<body>
<form id="form1" runat="server">
<uc:ctl_Calendar ID="orgCalA" runat="server" />
</form>
</body>
</html>
