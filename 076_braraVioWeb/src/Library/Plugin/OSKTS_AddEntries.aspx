<%@ Page Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.OSKTS_AddEntries" %>
<%@ Register Src="~/ctl_OSKTS_AddEntries.ascx" TagPrefix="uc" TagName="ctl_OSKTS_AddEntries" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>braraVio Web</title></head>
<body>
<form id="form1" runat="server">
<uc:ctl_OSKTS_AddEntries ID="add1" runat="server" />
</form>
</body>
</html>
