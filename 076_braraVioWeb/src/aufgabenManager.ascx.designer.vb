Option Strict On
Option Explicit On


Namespace braraVio.Web
Partial Public Class AufgabenManager

    '''<summary>
    '''scriptManager1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designer-Datei in eine Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents scriptManager1 As Global.System.Web.UI.ScriptManager

    '''<summary>
    '''ajaxManager1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designer-Datei in eine Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ajaxManager1 As Global.Telerik.Web.UI.RadAjaxManager

    '''<summary>
    '''splitter-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designer-Datei in eine Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents splitter As Global.Telerik.Web.UI.RadSplitter

    '''<summary>
    '''paneToolbar-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designer-Datei in eine Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents paneToolbar As Global.Telerik.Web.UI.RadPane

    '''<summary>
    '''tbTools-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designer-Datei in eine Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents tbTools As Global.Telerik.Web.UI.RadToolBar

    '''<summary>
    '''paneGrid-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designer-Datei in eine Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents paneGrid As Global.Telerik.Web.UI.RadPane

    '''<summary>
    '''gvTasks-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designer-Datei in eine Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents gvTasks As Global.Telerik.Web.UI.RadGrid

    '''<summary>
    '''RadSplitBar1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designer-Datei in eine Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadSplitBar1 As Global.Telerik.Web.UI.RadSplitBar

    '''<summary>
    '''paneDetails-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designer-Datei in eine Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents paneDetails As Global.Telerik.Web.UI.RadPane

    '''<summary>
    '''taskDetails-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designer-Datei in eine Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents taskDetails As Global.System.Web.UI.WebControls.DetailsView
End Class
End Namespace
