Option Strict On
Option Explicit On


Namespace braraVio.Web
    
    Partial Public Class CreateNextActivity
        
        '''<summary>
        '''form1-Control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
        
        '''<summary>
        '''create1 control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents create1 As Global.braraVio.Web.ctl_CreateNextActivity
    End Class
End Namespace
