<%@ Control Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.ctl_OSWFG_FAutoVorgaenge" %>
<telerik:RadScriptManager ID="scriptManager1" runat="server" />
<telerik:RadStyleSheetManager ID="cssManager1" runat="server" />
<telerik:RadSkinManager ID="skinManager1" runat="server" />
<telerik:RadAjaxManager ID="ajaxManager1" runat="server" />
<telerik:RadAjaxLoadingPanel ID="loadingPanel1" runat="server" />
<asp:Panel ID="pnlStandard" runat="server" />
<asp:RadioButton ID="rdbStandardActivity" runat="server" />
<asp:Label ID="lblStandardSubject" runat="server" />
<telerik:RadComboBox ID="cboStandardSubject" runat="server" />
<asp:Panel ID="pnlWorkflow" runat="server" />
<asp:RadioButton ID="rdbNewWorkflowActivity" runat="server" />
<asp:RadioButton ID="rdbAddWorkflowToActivity" runat="server" />
<asp:Label ID="lblSelectWorkflowDefintion" runat="server" />
<telerik:RadGrid ID="gridWorkflows" runat="server">
  <MasterTableView DataKeyNames="RecordOID" />
</telerik:RadGrid>
<asp:Panel ID="pnlResponsibilities" runat="server" />
<asp:RadioButton ID="rdbResUse" runat="server" />
<asp:RadioButton ID="rdbResCreate" runat="server" />
<telerik:RadComboBox ID="cboResponsible" runat="server" />
<asp:Button ID="btnOk" runat="server" Text="OK" />
<asp:Button ID="btnCancel" runat="server" Text="Abbrechen" />
