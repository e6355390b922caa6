<%@ Page Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.ChooseContactCountry" %>
<%@ Register Src="~/ctlChooseCountry.ascx" TagPrefix="uc" TagName="ctlChooseCountry" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>braraVio Web</title></head>
<body>
<form id="form1" runat="server">
<uc:ctlChooseCountry ID="choose1" runat="server" Table="Ansprechpartner" Field="Land" />
</form>
</body>
</html>
