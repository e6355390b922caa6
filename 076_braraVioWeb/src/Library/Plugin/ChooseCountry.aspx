<%@ Page Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.ChooseCountry" %>
<%@ Register Src="~/ctlChooseCountry.ascx" TagPrefix="uc" TagName="ctlChooseCountry" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>braraVio Web</title></head>
<body>
<form id="form1" runat="server">
<uc:ctlChooseCountry ID="choose1" runat="server" Table="Adressen" Field="Land" />
</form>
</body>
</html>
