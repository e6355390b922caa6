Option Strict On
Option Explicit On

Namespace braraVio.Web
    
    Partial Public Class calendar
        
        '''<summary>
        '''form1-Steuerelement.
        '''</summary>
        '''<remarks>
        '''Automatisch generiertes Feld.
        '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
        '''</remarks>
        Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
        
        '''<summary>
        '''orgCalA-Steuerelement.
        '''</summary>
        '''<remarks>
        '''Automatisch generiertes Feld.
        '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
        '''</remarks>
        Protected WithEvents orgCalA As Global.braraVio.Web.ctl_Calendar
    End Class
End Namespace
