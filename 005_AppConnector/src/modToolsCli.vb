''' <summary>
''' Holds the client registry key paths and reads a value from a subkey of the client key under
''' HKEY_LOCAL_MACHINE.
''' </summary>
Module modToolsCli
#Region "Constants"
    Friend Const TMCReg As String = "SOFTWARE\SymeMex\Client"
    Friend Const ErrorRegkey As String = "SOFTWARE\SymeMex\Client\ErrorAction"
#End Region
#Region "Functions"
    Friend Function GetRegValueHKLM_TMC(ByVal key As String, _
                                         ByVal sName As String, _
                                         Optional ByVal sDefault As String = "") As String
        ' GetRegValue returns sDefault when the key or value is missing or the read fails; e.g.
        ' key "X" reads from the client key's "X" subkey.
        Dim sReturn As String = modTools.GetRegValue(Microsoft.Win32.Registry.LocalMachine, _
                                                     IO.Path.Combine(TMCReg, key), _
                                                     sName, _
                                                     sDefault)
        Return sReturn
    End Function
#End Region

End Module
