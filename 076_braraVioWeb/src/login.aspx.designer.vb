Option Strict On
Option Explicit On

Imports log4net
Imports Telerik.Web.UI

Namespace braraVio.Web

Partial Public Class login

    '''<summary>
    '''Steuerelement form1.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeindeclassertion von der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Steuerelement scriptManager2.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeindeclassertion von der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents scriptManager2 As Global.Telerik.Web.UI.RadScriptManager

    '''<summary>
    '''Steuerelement cssManager.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeindeclassertion von der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents cssManager As Global.Telerik.Web.UI.RadStyleSheetManager

    '''<summary>
    '''Steuerelement RadAjaxLoadingPanel1.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeindeclassertion von der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadAjaxLoadingPanel1 As Global.Telerik.Web.UI.RadAjaxLoadingPanel

    '''<summary>
    '''Steuerelement container.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeindeclassertion von der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents container As Global.Telerik.Web.UI.RadAjaxPanel

    '''<summary>
    '''Steuerelement imgLogo.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeindeclassertion von der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents imgLogo As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''Steuerelement lblbraraVioWeb.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeindeclassertion von der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblbraraVioWeb As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Steuerelement lblbraraVioWebVersion.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeindeclassertion von der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblbraraVioWebVersion As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Steuerelement lblErrorMessage.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeindeclassertion von der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblErrorMessage As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Steuerelement lblNoticeMessage.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeindeclassertion von der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblNoticeMessage As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Steuerelement lblUserOnline.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeindeclassertion von der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblUserOnline As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Steuerelement lblDatabase.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeindeclassertion von der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblDatabase As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Steuerelement cboDatabase.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeindeclassertion von der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents cboDatabase As Global.Telerik.Web.UI.RadComboBox

    '''<summary>
    '''Steuerelement lblUsername.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeindeclassertion von der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblUsername As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Steuerelement txtUsername.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeindeclassertion von der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents txtUsername As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''Steuerelement chkSave.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeindeclassertion von der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents chkSave As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Steuerelement lblPassword.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeindeclassertion von der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblPassword As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Steuerelement txtPassword.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeindeclassertion von der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents txtPassword As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''Steuerelement btnLogin.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeindeclassertion von der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents btnLogin As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Steuerelement btnCancel.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeindeclassertion von der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Steuerelement btnHelp.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeindeclassertion von der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents btnHelp As Global.System.Web.UI.WebControls.Button
End Class
End Namespace
