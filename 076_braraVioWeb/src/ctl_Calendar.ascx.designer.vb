Option Strict On
Option Explicit On

Namespace braraVio.Web
Partial Public Class ctl_Calendar

    '''<summary>
    '''RadScriptManager1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents RadScriptManager1 As Global.Telerik.Web.UI.RadScriptManager

    '''<summary>
    '''RadStyleSheetManager1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents RadStyleSheetManager1 As Global.Telerik.Web.UI.RadStyleSheetManager

    '''<summary>
    '''RadAjaxLoadingPanel1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents RadAjaxLoadingPanel1 As Global.Telerik.Web.UI.RadAjaxLoadingPanel

    '''<summary>
    '''RadAjaxManager1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents RadAjaxManager1 As Global.Telerik.Web.UI.RadAjaxManager

    '''<summary>
    '''radSciptBlock1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents radSciptBlock1 As Global.Telerik.Web.UI.RadScriptBlock

    '''<summary>
    '''btnAppointmentDetails Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnAppointmentDetails As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''appointmentId Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents appointmentId As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''splitter1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents splitter1 As Global.Telerik.Web.UI.RadSplitter

    '''<summary>
    '''paneSchedule Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents paneSchedule As Global.Telerik.Web.UI.RadPane

    '''<summary>
    '''splitter2 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents splitter2 As Global.Telerik.Web.UI.RadSplitter

    '''<summary>
    '''radpane1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents radpane1 As Global.Telerik.Web.UI.RadPane

    '''<summary>
    '''contextEdit Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents contextEdit As Global.Telerik.Web.UI.RadContextMenu

    '''<summary>
    '''contextNew Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents contextNew As Global.Telerik.Web.UI.RadContextMenu

    '''<summary>
    '''schedule Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents schedule As Global.Telerik.Web.UI.RadScheduler

    '''<summary>
    '''radsplittbar1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents radsplittbar1 As Global.Telerik.Web.UI.RadSplitBar

    '''<summary>
    '''ranpane2 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ranpane2 As Global.Telerik.Web.UI.RadPane

    '''<summary>
    '''pnlDetails Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents pnlDetails As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblAppInfo Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents lblAppInfo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblAppTablename Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents lblAppTablename As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblAppStart Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents lblAppStart As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblAppType Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents lblAppType As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblAppEnd Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents lblAppEnd As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblAppSubject Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents lblAppSubject As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblAppMemo Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents lblAppMemo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblAppResponsible Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents lblAppResponsible As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''rdbAppInterval Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents rdbAppInterval As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''lblAppEntries Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents lblAppEntries As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCalendarVersion Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents lblCalendarVersion As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''splittbar1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents splittbar1 As Global.Telerik.Web.UI.RadSplitBar

    '''<summary>
    '''paneSelection Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents paneSelection As Global.Telerik.Web.UI.RadPane

    '''<summary>
    '''pnlCalendar Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents pnlCalendar As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''calendar Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents calendar As Global.Telerik.Web.UI.RadCalendar

    '''<summary>
    '''pnlFilter Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents pnlFilter As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''tabStrip Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents tabStrip As Global.Telerik.Web.UI.RadTabStrip

    '''<summary>
    '''multiPage Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents multiPage As Global.Telerik.Web.UI.RadMultiPage

    '''<summary>
    '''viewUsers Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents viewUsers As Global.Telerik.Web.UI.RadPageView

    '''<summary>
    '''gridUsers Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents gridUsers As Global.Telerik.Web.UI.RadGrid

    '''<summary>
    '''skinManager1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents skinManager1 As Global.Telerik.Web.UI.RadSkinManager

    '''<summary>
    '''viewContacts Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Deklaration des Felds aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents viewContacts As Global.Telerik.Web.UI.RadPageView
End Class
End Namespace
