Option Strict On
Option Explicit On

Namespace braraVio.Web
Partial Public Class ctl_Merkmale

    '''<summary>
    '''scriptManager1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents scriptManager1 As Global.Telerik.Web.UI.RadScriptManager

    '''<summary>
    '''cssManager1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents cssManager1 As Global.Telerik.Web.UI.RadStyleSheetManager

    '''<summary>
    '''skinManager1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents skinManager1 As Global.Telerik.Web.UI.RadSkinManager

    '''<summary>
    '''ajaxManager1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents ajaxManager1 As Global.Telerik.Web.UI.RadAjaxManager

    '''<summary>
    '''loadingPanel1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents loadingPanel1 As Global.Telerik.Web.UI.RadAjaxLoadingPanel

    '''<summary>
    '''pnlGroup-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents pnlGroup As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblGroup-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents lblGroup As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''cboGroup-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents cboGroup As Global.Telerik.Web.UI.RadComboBox

    '''<summary>
    '''pnlAttributes-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents pnlAttributes As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblAttributes-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents lblAttributes As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lstAttributes-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents lstAttributes As Global.Telerik.Web.UI.RadListBox

    '''<summary>
    '''pnlValue-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents pnlValue As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblValue-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents lblValue As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lstValue-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents lstValue As Global.Telerik.Web.UI.RadListBox

    '''<summary>
    '''pnlRange-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents pnlRange As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblFrom-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents lblFrom As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''dtStart-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents dtStart As Global.Telerik.Web.UI.RadDatePicker

    '''<summary>
    '''lblTo-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents lblTo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''dtTo-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents dtTo As Global.Telerik.Web.UI.RadDatePicker

    '''<summary>
    '''pnlMemo-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents pnlMemo As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblMemo-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents lblMemo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtMemo-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents txtMemo As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''chkAllMarked-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents chkAllMarked As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''pnlButtons-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents pnlButtons As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''btnOk-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents btnOk As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnCancel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.Button
End Class
End Namespace
