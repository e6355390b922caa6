<%@ Page Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.SendMailAdressen" %>
<%@ Register Src="~/ctl_SendMailAdressen.ascx" TagPrefix="uc" TagName="ctl_SendMailAdressen" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>braraVio Web</title></head>
<body>
<form id="form1" runat="server">
<uc:ctl_SendMailAdressen ID="sendMail1" runat="server" Table="Adressen" />
</form>
</body>
</html>
