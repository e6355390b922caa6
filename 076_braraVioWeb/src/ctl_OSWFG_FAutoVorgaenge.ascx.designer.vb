Option Strict On
Option Explicit On


Namespace braraVio.Web

Partial Public Class ctl_OSWFG_FAutoVorgaenge

    '''<summary>
    '''scriptManager1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nur das Feld deklaration von der Designtime.Designer-Datei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents scriptManager1 As Global.Telerik.Web.UI.RadScriptManager

    '''<summary>
    '''cssManager1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nur das Feld deklaration von der Designtime.Designer-Datei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents cssManager1 As Global.Telerik.Web.UI.RadStyleSheetManager

    '''<summary>
    '''skinManager1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nur das Feld deklaration von der Designtime.Designer-Datei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents skinManager1 As Global.Telerik.Web.UI.RadSkinManager

    '''<summary>
    '''ajaxManager1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nur das Feld deklaration von der Designtime.Designer-Datei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents ajaxManager1 As Global.Telerik.Web.UI.RadAjaxManager

    '''<summary>
    '''loadingPanel1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nur das Feld deklaration von der Designtime.Designer-Datei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents loadingPanel1 As Global.Telerik.Web.UI.RadAjaxLoadingPanel

    '''<summary>
    '''pnlStandard Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nur das Feld deklaration von der Designtime.Designer-Datei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents pnlStandard As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''rdbStandardActivity Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nur das Feld deklaration von der Designtime.Designer-Datei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents rdbStandardActivity As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''lblStandardSubject Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nur das Feld deklaration von der Designtime.Designer-Datei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblStandardSubject As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''cboStandardSubject Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nur das Feld deklaration von der Designtime.Designer-Datei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents cboStandardSubject As Global.Telerik.Web.UI.RadComboBox

    '''<summary>
    '''pnlWorkflow Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nur das Feld deklaration von der Designtime.Designer-Datei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents pnlWorkflow As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''rdbNewWorkflowActivity Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nur das Feld deklaration von der Designtime.Designer-Datei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents rdbNewWorkflowActivity As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdbAddWorkflowToActivity Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nur das Feld deklaration von der Designtime.Designer-Datei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents rdbAddWorkflowToActivity As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''lblSelectWorkflowDefintion Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nur das Feld deklaration von der Designtime.Designer-Datei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblSelectWorkflowDefintion As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''gridWorkflows Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nur das Feld deklaration von der Designtime.Designer-Datei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents gridWorkflows As Global.Telerik.Web.UI.RadGrid

    '''<summary>
    '''pnlResponsibilities Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nur das Feld deklaration von der Designtime.Designer-Datei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents pnlResponsibilities As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''rdbResUse Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nur das Feld deklaration von der Designtime.Designer-Datei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents rdbResUse As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdbResCreate Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nur das Feld deklaration von der Designtime.Designer-Datei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents rdbResCreate As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''cboResponsible Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nur das Feld deklaration von der Designtime.Designer-Datei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents cboResponsible As Global.Telerik.Web.UI.RadComboBox

    '''<summary>
    '''btnOk Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nur das Feld deklaration von der Designtime.Designer-Datei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents btnOk As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnCancel Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nur das Feld deklaration von der Designtime.Designer-Datei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.Button
End Class
End Namespace
