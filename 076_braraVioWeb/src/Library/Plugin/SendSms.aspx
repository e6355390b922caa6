<%@ Page Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.SendSms" %>
<!DOCTYPE html>
<html>
<head runat="server"><title id="page_title" runat="server">SMS</title></head>
<body>
<form id="form1" runat="server">
<telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
<telerik:RadStyleSheetManager ID="RadStyleSheetManager1" runat="server" />
<telerik:RadAjaxManager ID="ajaxManager1" runat="server" />
<p><asp:TextBox ID="sms_text" runat="server" TextMode="MultiLine" Rows="4" Columns="50" MaxLength="160" /></p>
<fieldset><legend>CONFIDENCE CENTER</legend>
  <p>E-Mail-Adresse <asp:TextBox ID="sms_username" runat="server" />
     Passwort <asp:TextBox ID="sms_passwd" runat="server" TextMode="Password" />
     <asp:Button ID="sms_btn_check" runat="server" Text="Zugangsdaten prüfen" />
     <asp:HyperLink ID="sms_register" runat="server" Text="Registrieren" Target="_blank" /></p>
  <p>Versandart <asp:DropDownList ID="sms_type" runat="server" AutoPostBack="true">
       <asp:ListItem Text="Budget-SMS" Value="256" />
       <asp:ListItem Text="Sofort-SMS mit Absender" Value="512" />
     </asp:DropDownList>
     Absender <asp:TextBox ID="sms_sender" runat="server" MaxLength="11" /></p>
  <p>Versand am <telerik:RadDateTimePicker ID="sms_dt" runat="server" />
     <asp:CheckBox ID="sms_approved" runat="server" Text="Vor dem Versand freigeben" /></p>
</fieldset>
<fieldset><legend><asp:CheckBox ID="sms_create_activity" runat="server" Text="Aktivität zum Vorgang anlegen" /></legend>
  <telerik:RadGrid ID="gvProcesses" runat="server" AutoGenerateColumns="false">
    <MasterTableView DataKeyNames="recordoid">
      <Columns>
        <telerik:GridBoundColumn DataField="process" HeaderText="Vorgang" />
        <telerik:GridBoundColumn DataField="start" HeaderText="Beginn" DataFormatString="{0:d}" />
      </Columns>
    </MasterTableView>
  </telerik:RadGrid>
  <p>Neuer Vorgang <asp:TextBox ID="sms_new_activity" runat="server" />
     <asp:Button ID="btn_sms_new_process" runat="server" Text="Anlegen" /></p>
</fieldset>
<p><asp:Button ID="sms_btn_ok" runat="server" Text="Senden" />
   <asp:Button ID="sms_btn_cancel" runat="server" Text="Abbrechen" OnClientClick="window.close();return false;" /></p>
</form>
</body>
</html>
