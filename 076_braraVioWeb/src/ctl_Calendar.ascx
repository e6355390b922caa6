<%@ Control Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.ctl_Calendar" %>
<telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
<telerik:RadStyleSheetManager ID="RadStyleSheetManager1" runat="server" />
<telerik:RadSkinManager ID="skinManager1" runat="server" />
<telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" />
<telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
<telerik:RadScriptBlock ID="radSciptBlock1" runat="server">
<script type="text/javascript">
  function ShowAppointmentDetails(id) {
    document.getElementById('<%= appointmentId.ClientID %>').value = id;
    document.getElementById('<%= btnAppointmentDetails.ClientID %>').click();
  }
</script>
</telerik:RadScriptBlock>
<div style="display:none">
  <asp:Button ID="btnAppointmentDetails" runat="server" Text="Details" />
  <asp:HiddenField ID="appointmentId" runat="server" />
</div>
<telerik:RadSplitter ID="splitter1" runat="server">
  <telerik:RadPane ID="paneSelection" runat="server">
    <asp:Panel ID="pnlCalendar" runat="server"><telerik:RadCalendar ID="calendar" runat="server" /></asp:Panel>
    <asp:Panel ID="pnlFilter" runat="server">
      <telerik:RadTabStrip ID="tabStrip" runat="server" MultiPageID="multiPage">
        <Tabs>
          <telerik:RadTab Text="Benutzer" PageViewID="viewUsers" />
          <telerik:RadTab Text="Kontakte" PageViewID="viewContacts" />
        </Tabs>
      </telerik:RadTabStrip>
      <telerik:RadMultiPage ID="multiPage" runat="server">
        <telerik:RadPageView ID="viewUsers" runat="server">
          <telerik:RadGrid ID="gridUsers" runat="server" AllowMultiRowSelection="true" AutoGenerateColumns="false">
            <MasterTableView DataKeyNames="Name">
              <Columns><telerik:GridBoundColumn DataField="NameDisplay" HeaderText="Benutzer" /></Columns>
            </MasterTableView>
          </telerik:RadGrid>
        </telerik:RadPageView>
        <telerik:RadPageView ID="viewContacts" runat="server" />
      </telerik:RadMultiPage>
    </asp:Panel>
  </telerik:RadPane>
  <telerik:RadSplitBar ID="splittbar1" runat="server" />
  <telerik:RadPane ID="paneSchedule" runat="server">
    <telerik:RadSplitter ID="splitter2" runat="server" Orientation="Horizontal">
      <telerik:RadPane ID="radpane1" runat="server">
        <telerik:RadContextMenu ID="contextEdit" runat="server" />
        <telerik:RadContextMenu ID="contextNew" runat="server" />
        <telerik:RadScheduler ID="schedule" runat="server" SelectedView="WeekView" OnClientAppointmentClick="ShowAppointmentDetails"
            DataKeyField="RecordOid" DataSubjectField="Subject" DataStartField="StartDate" DataEndField="EndDate">
          <AdvancedEditTemplate>
            <asp:Panel ID="pnlNotice" runat="server" Visible="false"><asp:Label ID="lblNotice" runat="server" /></asp:Panel>
            <asp:RadioButton ID="rdbAppointment1" runat="server" GroupName="appointmentKind" Text="Termin" Checked="true" />
            <asp:RadioButton ID="rdbAppointment2" runat="server" GroupName="appointmentKind" Text="Frei" />
            <table>
              <tr><td>Betreff</td><td><asp:TextBox ID="txtSubject" runat="server" Text='<%# Eval("Subject") %>' /></td></tr>
              <tr><td>Beginn</td><td><telerik:RadDateTimePicker ID="dtStart" runat="server" SelectedDate='<%# Eval("Start") %>' /></td></tr>
              <tr><td>Ende</td><td><telerik:RadDateTimePicker ID="dtEnd" runat="server" SelectedDate='<%# Eval("End") %>' /></td></tr>
              <tr><td>Art</td><td><telerik:RadComboBox ID="cboType" runat="server" /></td></tr>
              <tr><td>Verantwortlich</td><td><telerik:RadComboBox ID="cboResponsible" runat="server" /></td></tr>
              <tr><td>Absender</td><td><telerik:RadComboBox ID="cboCreator" runat="server" /></td></tr>
              <tr><td>Notiz</td><td><asp:TextBox ID="txtMemo" runat="server" TextMode="MultiLine" /></td></tr>
              <tr><td>Info</td><td><asp:TextBox ID="txtInfo" runat="server" TextMode="MultiLine" ReadOnly="true" /></td></tr>
            </table>
            <asp:CheckBox ID="chkDone" runat="server" Text="Erledigt" />
            <asp:CheckBox ID="chkInbound" runat="server" Text="Eingang" />
            <asp:CheckBox ID="chkConfidential" runat="server" Text="Vertraulich" />
            <asp:Button ID="btnUpdate" runat="server" CommandName="Update" Text="Speichern" />
          </AdvancedEditTemplate>
        </telerik:RadScheduler>
      </telerik:RadPane>
      <telerik:RadSplitBar ID="radsplittbar1" runat="server" />
      <telerik:RadPane ID="ranpane2" runat="server">
        <asp:Panel ID="pnlDetails" runat="server">
          <table>
            <tr><td>Betreff</td><td><asp:Label ID="lblAppSubject" runat="server" /></td></tr>
            <tr><td>Beginn</td><td><asp:Label ID="lblAppStart" runat="server" /></td></tr>
            <tr><td>Ende</td><td><asp:Label ID="lblAppEnd" runat="server" /></td></tr>
            <tr><td>Tabelle</td><td><asp:Label ID="lblAppTablename" runat="server" /></td></tr>
            <tr><td>Art</td><td><asp:Label ID="lblAppType" runat="server" /></td></tr>
            <tr><td>Verantwortlich</td><td><asp:Label ID="lblAppResponsible" runat="server" /></td></tr>
            <tr><td>Notiz</td><td><asp:Label ID="lblAppMemo" runat="server" /></td></tr>
            <tr><td>Info</td><td><asp:Label ID="lblAppInfo" runat="server" /></td></tr>
          </table>
        </asp:Panel>
        <asp:RadioButtonList ID="rdbAppInterval" runat="server" AutoPostBack="true" RepeatDirection="Horizontal">
          <asp:ListItem Text="15 Minuten" Value="15" />
          <asp:ListItem Text="30 Minuten" Value="30" Selected="True" />
          <asp:ListItem Text="60 Minuten" Value="60" />
        </asp:RadioButtonList>
        <asp:Label ID="lblAppEntries" runat="server" Text="{0} Termine" EnableViewState="false" />
        <asp:Label ID="lblCalendarVersion" runat="server" Text="braraVio Kalender" />
      </telerik:RadPane>
    </telerik:RadSplitter>
  </telerik:RadPane>
</telerik:RadSplitter>
