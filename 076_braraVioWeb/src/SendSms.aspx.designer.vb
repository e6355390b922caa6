Namespace braraVio.Web
Partial Public Class SendSms

    '''<summary>
    '''page_title Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    ''' Zum Ändern verschieben Sie die Deklaration der Variablen aus der Designer-Datei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents page_title As Global.System.Web.UI.HtmlControls.HtmlTitle

    '''<summary>
    '''form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    ''' Zum Ändern verschieben Sie die Deklaration der Variablen aus der Designer-Datei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''RadScriptManager1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    ''' Zum Ändern verschieben Sie die Deklaration der Variablen aus der Designer-Datei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents RadScriptManager1 As Global.Telerik.Web.UI.RadScriptManager

    '''<summary>
    '''RadStyleSheetManager1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    ''' Zum Ändern verschieben Sie die Deklaration der Variablen aus der Designer-Datei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents RadStyleSheetManager1 As Global.Telerik.Web.UI.RadStyleSheetManager

    '''<summary>
    '''ajaxManager1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    ''' Zum Ändern verschieben Sie die Deklaration der Variablen aus der Designer-Datei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ajaxManager1 As Global.Telerik.Web.UI.RadAjaxManager

    '''<summary>
    '''sms_text-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    ''' Zum Ändern verschieben Sie die Deklaration der Variablen aus der Designer-Datei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents sms_text As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''sms_create_activity-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    ''' Zum Ändern verschieben Sie die Deklaration der Variablen aus der Designer-Datei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents sms_create_activity As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''sms_username-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    ''' Zum Ändern verschieben Sie die Deklaration der Variablen aus der Designer-Datei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents sms_username As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''sms_passwd-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    ''' Zum Ändern verschieben Sie die Deklaration der Variablen aus der Designer-Datei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents sms_passwd As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''sms_register-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    ''' Zum Ändern verschieben Sie die Deklaration der Variablen aus der Designer-Datei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents sms_register As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''sms_btn_check-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    ''' Zum Ändern verschieben Sie die Deklaration der Variablen aus der Designer-Datei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents sms_btn_check As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''sms_type-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    ''' Zum Ändern verschieben Sie die Deklaration der Variablen aus der Designer-Datei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents sms_type As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''sms_dt-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    ''' Zum Ändern verschieben Sie die Deklaration der Variablen aus der Designer-Datei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents sms_dt As Global.Telerik.Web.UI.RadDateTimePicker

    '''<summary>
    '''sms_sender-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    ''' Zum Ändern verschieben Sie die Deklaration der Variablen aus der Designer-Datei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents sms_sender As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''sms_approved-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    ''' Zum Ändern verschieben Sie die Deklaration der Variablen aus der Designer-Datei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents sms_approved As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''gvProcesses-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    ''' Zum Ändern verschieben Sie die Deklaration der Variablen aus der Designer-Datei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents gvProcesses As Global.Telerik.Web.UI.RadGrid

    '''<summary>
    '''sms_new_activity-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    ''' Zum Ändern verschieben Sie die Deklaration der Variablen aus der Designer-Datei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents sms_new_activity As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btn_sms_new_process-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    ''' Zum Ändern verschieben Sie die Deklaration der Variablen aus der Designer-Datei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btn_sms_new_process As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''sms_btn_ok-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    ''' Zum Ändern verschieben Sie die Deklaration der Variablen aus der Designer-Datei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents sms_btn_ok As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''sms_btn_cancel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    ''' Zum Ändern verschieben Sie die Deklaration der Variablen aus der Designer-Datei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents sms_btn_cancel As Global.System.Web.UI.WebControls.Button
End Class
End Namespace
