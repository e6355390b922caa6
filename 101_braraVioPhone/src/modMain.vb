''' <summary>
''' Starts the program: Main enables visual styles, then creates the shared myApp object used by the
''' keyboard hook module, marks it standalone and visible, and logs any startup exception.
''' </summary>
Module modMain
    Const gcMod = "modMain"


    Friend WithEvents myApp As Application = Nothing
    Private frm As New frmAbout

    <STAThread()>
    Friend Sub Main(ByVal args() As String)
        Try
            System.Windows.Forms.Application.EnableVisualStyles()
            myApp = New Application()
            myApp.Standalone = True
            myApp.Visible = True
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
End Module
