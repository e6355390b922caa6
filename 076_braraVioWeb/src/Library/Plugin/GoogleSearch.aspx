<%@ Page Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.GoogleSearch" %>
<%@ Register Src="~/googleSearch.ascx" TagPrefix="uc" TagName="ctl_GoogleSearch" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>braraVio Web</title></head>
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<uc:ctl_GoogleSearch ID="google1" runat="server" />
</form>
</body>
</html>
