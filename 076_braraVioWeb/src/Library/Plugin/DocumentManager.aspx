<%@ Page Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.DocumentManager1" %>
<%@ Register Src="~/ctl_DocumentManager.ascx" TagPrefix="uc" TagName="ctl_DocumentManager" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>braraVio Web</title></head>
<body>
<form id="form1" runat="server">
<uc:ctl_DocumentManager ID="doc1" runat="server" />
</form>
</body>
</html>
