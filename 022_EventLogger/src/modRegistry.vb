Imports Microsoft.Win32

Friend Module modRegistry
    ''' <summary>
    ''' A missing key or value, or any failure, gives sDefault.
    ''' </summary>
    Friend Function GetRegValue(ByVal key As RegistryKey, ByVal sKey As String, ByVal sName As String, Optional ByVal sDefault As String = "") As String
        Try
            Dim regkey As RegistryKey = key.OpenSubKey(sKey)
            If regkey IsNot Nothing Then
                ' GetValue returns sDefault for a missing value. The Object result is converted to
                ' String on assignment, so a DWORD of 5 comes back as "5".
                GetRegValue = regkey.GetValue(sName, sDefault)
                regkey.Close()
            Else
                GetRegValue = sDefault
            End If
        Catch ex As Exception
            GetRegValue = sDefault
        End Try
    End Function
End Module
