<%@ Control Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.ctl_ExpressionEditor" %>
<telerik:RadAjaxLoadingPanel ID="loadingPanel1" runat="server" />
<telerik:RadAjaxManager ID="ajaxManager1" runat="server" />
<asp:Panel ID="pnlTab" runat="server">
  <telerik:RadTabStrip ID="tbBraravio" runat="server" MultiPageID="mpBraravio">
    <Tabs>
      <telerik:RadTab Text="Tabellen" PageViewID="pvTables" />
      <telerik:RadTab Text="Funktionen" PageViewID="pvCoreFunctions" />
      <telerik:RadTab Text="Eigene Funktionen" PageViewID="pvCustomFunctions" />
      <telerik:RadTab Text="Variablen" PageViewID="pvPersisVars" />
    </Tabs>
  </telerik:RadTabStrip>
  <telerik:RadMultiPage ID="mpBraravio" runat="server">
    <telerik:RadPageView ID="pvTables" runat="server">
      <telerik:RadTreeView ID="tvTables" runat="server" />
      <asp:Button ID="btnInsert" runat="server" Text="Einfügen" />
    </telerik:RadPageView>
    <telerik:RadPageView ID="pvCoreFunctions" runat="server">
      <telerik:RadListBox ID="lbCoreFunctions" runat="server" DataTextField="Title" DataValueField="Value" />
      <asp:Button ID="Button1" runat="server" Text="Einfügen" />
    </telerik:RadPageView>
    <telerik:RadPageView ID="pvCustomFunctions" runat="server">
      <telerik:RadListBox ID="lbCustomFunctions" runat="server" DataTextField="Title" DataValueField="Value" />
      <asp:Button ID="Button2" runat="server" Text="Einfügen" />
    </telerik:RadPageView>
    <telerik:RadPageView ID="pvPersisVars" runat="server">
      <telerik:RadListBox ID="lbPersistVars" runat="server" DataTextField="Title" DataValueField="Value" />
      <asp:Button ID="Button3" runat="server" Text="Einfügen" />
    </telerik:RadPageView>
  </telerik:RadMultiPage>
</asp:Panel>
<asp:Panel ID="pnlCommands" runat="server">
  <asp:Button ID="btnNew" runat="server" Text="Neu" />
  <asp:Button ID="btnEvaluate" runat="server" Text="Auswerten" />
</asp:Panel>
<asp:Panel ID="pnlExpression" runat="server"><telerik:RadTextBox ID="txtExpression" runat="server" TextMode="MultiLine" /></asp:Panel>
<asp:Panel ID="pnpResult" runat="server"><telerik:RadTextBox ID="txtResult" runat="server" ReadOnly="true" /></asp:Panel>
