<%@ Page Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.CreateNextActivity" %>
<%@ Register Src="~/ctl_CreateNextActivity.ascx" TagPrefix="uc" TagName="ctl_CreateNextActivity" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>braraVio Web</title></head>
<body>
<form id="form1" runat="server">
<uc:ctl_CreateNextActivity ID="create1" runat="server" />
</form>
</body>
</html>
