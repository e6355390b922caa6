<%@ Page Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.CopyAddressToClipboard" %>
<%@ Register Src="~/ctl_CopyAddressToClipboard.ascx" TagPrefix="uc" TagName="ctl_CopyAddressToClipboard" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>braraVio Web</title></head>
<body>
<form id="form1" runat="server">
<uc:ctl_CopyAddressToClipboard ID="copy1" runat="server" />
</form>
</body>
</html>
