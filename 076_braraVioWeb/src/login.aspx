<%@ Page Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.login" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>braraVio Web - Anmeldung</title></head>
<body>
<form id="form1" runat="server">
<telerik:RadScriptManager ID="scriptManager2" runat="server" />
<telerik:RadStyleSheetManager ID="cssManager" runat="server" />
<telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" />
<telerik:RadAjaxPanel ID="container" runat="server" LoadingPanelID="RadAjaxLoadingPanel1">
  <asp:Image ID="imgLogo" runat="server" AlternateText="braraVio" />
  <h1><asp:Label ID="lblbraraVioWeb" runat="server" Text="braraVio Web" /></h1>
  <p><asp:Label ID="lblbraraVioWebVersion" runat="server" Text="Datenbankserver {0}" /></p>
  <p><asp:Label ID="lblErrorMessage" runat="server" ForeColor="Red" Visible="false" /></p>
  <p><asp:Label ID="lblNoticeMessage" runat="server" Visible="false" /></p>
  <p><asp:Label ID="lblUserOnline" runat="server" Text="Angemeldete Benutzer: {0}" /></p>
  <p><asp:Label ID="lblDatabase" runat="server" Text="Datenbank" AssociatedControlID="cboDatabase" />
     <telerik:RadComboBox ID="cboDatabase" runat="server" /></p>
  <p><asp:Label ID="lblUsername" runat="server" Text="Benutzername" AssociatedControlID="txtUsername" />
     <telerik:RadTextBox ID="txtUsername" runat="server" /></p>
  <p><asp:Label ID="lblPassword" runat="server" Text="Kennwort" AssociatedControlID="txtPassword" />
     <telerik:RadTextBox ID="txtPassword" runat="server" TextMode="Password" /></p>
  <p><asp:CheckBox ID="chkSave" runat="server" Text="Anmeldedaten speichern" /></p>
  <p><asp:Button ID="btnLogin" runat="server" Text="Anmelden" />
     <asp:Button ID="btnCancel" runat="server" Text="Abbrechen" />
     <asp:Button ID="btnHelp" runat="server" Text="Hilfe" OnClientClick="return false;" /></p>
</telerik:RadAjaxPanel>
</form>
</body>
</html>
