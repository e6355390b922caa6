' Finds the line name, stored as the "Eaz" value, by checking several HKCU locations in turn and
' returning the first non-empty one. The LineName property reruns the whole lookup on every read,
' and nothing is cached. Each source helper catches and logs its own errors and returns "" when it
' throws, so one failing source only makes the search fall through to the next. If no source has a
' value, LineName is an empty string.
Imports Microsoft.Win32

Public Class clsCTILineName

    Public ReadOnly Property LineName() As String
        Get
            Dim sResult As String = String.Empty
            Try
                sResult = LineName_From_Registry_Get()
            Catch ex As Exception
                modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            End Try
            Return sResult
        End Get
    End Property

    ''' <summary>
    ''' The order sets the priority: 1A-Client, then TeliBar, then SymeMex. A later source is
    ''' only read when every earlier one returned null or empty. The first check is always true
    ''' because sResult starts empty.
    ''' </summary>
    Private Function LineName_From_Registry_Get() As String
        Dim sResult As String = String.Empty
        Try
            If String.IsNullOrEmpty(sResult) Then
                sResult = LineName_From_1AClientRegistry_Get()
            End If

            If String.IsNullOrEmpty(sResult) Then
                sResult = LineName_From_TeliBarRegistry_Get()
            End If

            If String.IsNullOrEmpty(sResult) Then
                sResult = LineName_From_SymeMexRegistry_Get()
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
        Return sResult
    End Function

    Private Function LineName_From_TeliBarRegistry_Get() As String
        Dim sResult As String = String.Empty
        Try
            sResult = braraVio.Phone.modRegistry_TeliBar.GetRegValueHKCU_TeliBar("Networking", "Eaz", "")
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
        Return sResult
    End Function

    Private Function LineName_From_SymeMexRegistry_Get() As String
        Dim sResult As String = String.Empty
        Try
            sResult = braraVio.Phone.modRegistry_SymeMex.GetRegValueHKCU_SymeMex("Client\Networking", "Eaz", "")
            ' SymeMex is checked in two places: first through its module helper with the relative
            ' "Client\Networking" subkey, then at the fixed path
            ' SOFTWARE\SymeMex\Client\Networking. The second place is read only when the first
            ' gives null or empty.
            If String.IsNullOrEmpty(sResult) Then
                sResult = braraVio.Phone.modRegistry.GetRegValue(Registry.CurrentUser, "SOFTWARE\SymeMex\Client\Networking", "Eaz", "")
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
        Return sResult
    End Function

    Private Function LineName_From_1AClientRegistry_Get() As String
        Dim sResult As String = String.Empty
        Try
            ' The 1A-Client value lives under the same SOFTWARE\ROMICO branch of HKCU as the
            ' CTI_Client key, and it is read directly through modRegistry rather than through a
            ' product-specific helper.
            sResult = braraVio.Phone.modRegistry.GetRegValue(Registry.CurrentUser, "SOFTWARE\ROMICO\1A-Client\Networking", "Eaz", sResult)
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
        Return sResult
    End Function

End Class
