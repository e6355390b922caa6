Option Strict On
Option Explicit On

Namespace braraVio.Web
    
    Partial Public Class TechInfo
        
        '''<summary>
        '''pageTitle-Steuerelement.
        '''</summary>
        '''<remarks>
        '''Automatisch generiertes Feld.
        '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
        '''</remarks>
        Protected WithEvents pageTitle As Global.System.Web.UI.HtmlControls.HtmlTitle
        
        '''<summary>
        '''form1-Steuerelement.
        '''</summary>
        '''<remarks>
        '''Automatisch generiertes Feld.
        '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
        '''</remarks>
        Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
        
        '''<summary>
        '''tech1-Steuerelement.
        '''</summary>
        '''<remarks>
        '''Automatisch generiertes Feld.
        '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
        '''</remarks>
        Protected WithEvents tech1 As Global.braraVio.Web.ctl_TechInfo
    End Class
End Namespace
