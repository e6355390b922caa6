Option Strict On
Option Explicit On


Namespace braraVio.Web
    
    Partial Public Class ChooseContactCountry
        
        '''<summary>
        '''form1-Steuerelement.
        '''</summary>
        '''<remarks>
        '''Automatisch generiertes Feld.
        '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
        '''</remarks>
        Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
        
        '''<summary>
        '''choose1-Steuerelement.
        '''</summary>
        '''<remarks>
        '''Automatisch generiertes Feld.
        '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
        '''</remarks>
        Protected WithEvents choose1 As Global.braraVio.Web.ctlChooseCountry
    End Class
End Namespace
