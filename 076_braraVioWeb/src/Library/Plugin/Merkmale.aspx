<%@ Page Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.Merkmale" %>
<%@ Register Src="~/ctl_Merkmale.ascx" TagPrefix="uc" TagName="ctl_Merkmale" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>braraVio Web</title></head>
<body>
<form id="form1" runat="server">
<uc:ctl_Merkmale ID="merkmal1" runat="server" />
</form>
</body>
</html>
