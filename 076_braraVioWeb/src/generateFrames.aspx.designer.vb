Namespace braraVio.Web

    Partial Public Class generateFrames

        '''<summary>
        '''form1 Steuerelement.
        '''</summary>
        '''<remarks>
        '''Automatisch generiertes Feld.
        '''Um dies zu modifizieren verschieben Sie die Deklaration des Feldes aus der Designer-Datei in die Code-Behind-Datei.
        '''</remarks>
        Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

        '''<summary>
        '''ScriptManager1 Steuerelement.
        '''</summary>
        '''<remarks>
        '''Automatisch generiertes Feld.
        '''Um dies zu modifizieren verschieben Sie die Deklaration des Feldes aus der Designer-Datei in die Code-Behind-Datei.
        '''</remarks>
        Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager

        '''<summary>
        '''pnlFrames Steuerelement.
        '''</summary>
        '''<remarks>
        '''Automatisch generiertes Feld.
        '''Um dies zu modifizieren verschieben Sie die Deklaration des Feldes aus der Designer-Datei in die Code-Behind-Datei.
        '''</remarks>
        Protected WithEvents pnlFrames As Global.System.Web.UI.WebControls.Panel

        '''<summary>
        '''lblPlaceHolder Steuerelement.
        '''</summary>
        '''<remarks>
        '''Automatisch generiertes Feld.
        '''Um dies zu modifizieren verschieben Sie die Deklaration des Feldes aus der Designer-Datei in die Code-Behind-Datei.
        '''</remarks>
        Protected WithEvents lblPlaceHolder As Global.System.Web.UI.WebControls.Label
    End Class
End Namespace
