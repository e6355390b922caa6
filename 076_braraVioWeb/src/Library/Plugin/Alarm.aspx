<%@ Page Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.Alarmliste" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>braraVio Web - Alarmliste</title></head>
<body>
<form id="form1" runat="server">
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<telerik:RadAjaxPanel ID="ajaxPanel1" runat="server">
  <p><asp:Label ID="Label2" runat="server" Text="Alarme für" AssociatedControlID="ddlUser" />
     <telerik:RadComboBox ID="ddlUser" runat="server" AutoPostBack="true" />
     <asp:Label ID="lblAlarmsCount" runat="server" />
     <asp:Button ID="btnUpdate" runat="server" Text="Aktualisieren" /></p>
  <telerik:RadGrid ID="radAlarm" runat="server">
    <MasterTableView DataKeyNames="RecordOID,Exceeded,TableName">
      <Columns>
        <telerik:GridButtonColumn CommandName="mark" Text="Erledigt" />
        <telerik:GridButtonColumn CommandName="show" Text="Anzeigen" />
      </Columns>
    </MasterTableView>
  </telerik:RadGrid>
</telerik:RadAjaxPanel>
</form>
</body>
</html>
