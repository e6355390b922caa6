''' <summary>
''' Splits one semicolon-separated parameter string into a phone number, taken from the first field,
''' and a call id, taken from the second; any further fields are ignored. For example, "12345;77;x"
''' gives PhoneNumber "12345" and CallId "77", while "12345" alone leaves CallId empty. Both fields
''' start as empty strings, so a missing part reads as "". The values are fixed at construction and
''' are exposed only through read-only properties.
''' </summary>
<System.Runtime.InteropServices.ComVisibleAttribute(False)> _
Friend Class clsCTIClientRegistry_Param

    Friend ReadOnly Property PhoneNumber() As String
        Get
            Dim sResult As String = String.Empty
            Try
                sResult = sPhoneNumber
            Catch ex As Exception
                modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            End Try
            Return sResult
        End Get
    End Property
    Private sPhoneNumber As String

    Friend ReadOnly Property CallId() As String
        Get
            Dim sResult As String = String.Empty
            Try
                sResult = sCallId
            Catch ex As Exception
                modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            End Try
            Return sResult
        End Get
    End Property
    Private sCallId As String

    Private Const sSeparator As String = ";"

    Public Sub New(ByVal _sParam As String)
        Try
            sPhoneNumber = String.Empty
            sCallId = String.Empty
            Dim arrParams() As String = Split(_sParam, sSeparator)
            If arrParams.Length > 0 Then
                sPhoneNumber = arrParams(0)
            End If

            If arrParams.Length > 1 Then
                sCallId = arrParams(1)
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

End Class
