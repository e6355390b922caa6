<%@ Control Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.ctl_MarkAssistent" %>
<asp:ScriptManager ID="ScriptManager1" runat="server" />
<telerik:RadAjaxLoadingPanel ID="loadingPanel1" runat="server" />
<telerik:RadAjaxLoadingPanel ID="loadingPanel2" runat="server" />
<telerik:RadSkinManager ID="skinManager1" runat="server" />
<telerik:RadAjaxManager ID="ajaxManager1" runat="server" />
<asp:Panel ID="pnlTab" runat="server">
  <telerik:RadTabStrip ID="tsMark" runat="server" MultiPageID="mpMark">
    <Tabs>
      <telerik:RadTab Text="Markierungen" PageViewID="pvSimple" />
      <telerik:RadTab Text="Kombinieren" PageViewID="pvCombined" />
    </Tabs>
  </telerik:RadTabStrip>
  <telerik:RadMultiPage ID="mpMark" runat="server">
    <telerik:RadPageView ID="pvSimple" runat="server">
      <asp:Label ID="lblHeader" runat="server" />
      <telerik:RadListBox ID="lbMarks" runat="server" AutoPostBack="true" DataTextField="Title" DataValueField="Prq" DataKeyField="Id" />
      <asp:Button ID="btnNew" runat="server" Text="Neu" />
      <asp:Button ID="btnDelete" runat="server" Text="Löschen" />
      <asp:Button ID="btnRename" runat="server" Text="Umbenennen" />
      <telerik:RadTextBox ID="txtMarkCondition" runat="server" TextMode="MultiLine" />
      <asp:Button ID="btnSave" runat="server" Text="Speichern" />
      <asp:Button ID="btnOk" runat="server" Text="OK" />
      <asp:Button ID="btnCancel" runat="server" Text="Abbrechen" />
    </telerik:RadPageView>
    <telerik:RadPageView ID="pvCombined" runat="server">
      <asp:Label ID="Label1" runat="server" />
      <telerik:RadListBox ID="lbMarksCombined" runat="server" CheckBoxes="true" DataTextField="Title" DataValueField="Prq" DataKeyField="Id" />
      <asp:RadioButtonList ID="rdblSelection" runat="server">
        <asp:ListItem Text="Und" Value="AND" Selected="True" />
        <asp:ListItem Text="Oder" Value="OR" />
      </asp:RadioButtonList>
      <asp:Button ID="btnOkCombined" runat="server" Text="OK" />
      <asp:Button ID="btnCancelCombined" runat="server" Text="Abbrechen" />
    </telerik:RadPageView>
  </telerik:RadMultiPage>
</asp:Panel>
