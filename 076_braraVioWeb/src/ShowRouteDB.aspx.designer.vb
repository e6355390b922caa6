Option Strict On
Option Explicit On


Namespace braraVio.Web
    
    Partial Public Class ShowRouteDB
        
        '''<summary>
        '''form1-Steuerelement.
        '''</summary>
        '''<remarks>
        '''Automatisch generiertes Feld.
        '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
        '''</remarks>
        Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
        
        '''<summary>
        '''db1-Steuerelement.
        '''</summary>
        '''<remarks>
        '''Automatisch generiertes Feld.
        '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
        '''</remarks>
        Protected WithEvents db1 As Global.braraVio.Web.ctl_ShowRouteDB
    End Class
End Namespace
