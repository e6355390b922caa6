Option Strict On
Option Explicit On


Namespace braraVio.Web
    
    Partial Public Class Memo
        
        '''<summary>
        '''form1-Steuerelement.
        '''</summary>
        '''<remarks>
        '''Automatisch generiertes Feld.
        '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
        '''</remarks>
        Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
        
        '''<summary>
        '''RadScriptManager1-Steuerelement.
        '''</summary>
        '''<remarks>
        '''Automatisch generiertes Feld.
        '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
        '''</remarks>
        Protected WithEvents RadScriptManager1 As Global.Telerik.Web.UI.RadScriptManager
        
        '''<summary>
        '''RadStyleSheetManager1-Steuerelement.
        '''</summary>
        '''<remarks>
        '''Automatisch generiertes Feld.
        '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
        '''</remarks>
        Protected WithEvents RadStyleSheetManager1 As Global.Telerik.Web.UI.RadStyleSheetManager
        
        '''<summary>
        '''ajaxManager1-Steuerelement.
        '''</summary>
        '''<remarks>
        '''Automatisch generiertes Feld.
        '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
        '''</remarks>
        Protected WithEvents ajaxManager1 As Global.Telerik.Web.UI.RadAjaxManager
        
        '''<summary>
        '''Panel1-Steuerelement.
        '''</summary>
        '''<remarks>
        '''Automatisch generiertes Feld.
        '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
        '''</remarks>
        Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel
        
        '''<summary>
        '''lblHeader-Steuerelement.
        '''</summary>
        '''<remarks>
        '''Automatisch generiertes Feld.
        '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
        '''</remarks>
        Protected WithEvents lblHeader As Global.System.Web.UI.WebControls.Label
        
        '''<summary>
        '''txtMemo-Steuerelement.
        '''</summary>
        '''<remarks>
        '''Automatisch generiertes Feld.
        '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
        '''</remarks>
        Protected WithEvents txtMemo As Global.System.Web.UI.WebControls.TextBox
        
        '''<summary>
        '''btnSave-Steuerelement.
        '''</summary>
        '''<remarks>
        '''Automatisch generiertes Feld.
        '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
        '''</remarks>
        Protected WithEvents btnSave As Global.System.Web.UI.WebControls.Button
        
        '''<summary>
        '''btnClose-Steuerelement.
        '''</summary>
        '''<remarks>
        '''Automatisch generiertes Feld.
        '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
        '''</remarks>
        Protected WithEvents btnClose As Global.System.Web.UI.WebControls.Button
    End Class
End Namespace
