' Ties a registry change monitor to a callback interface. The constructor stores the interface,
' and Start_Exchanging builds a RegistryMonitor on the full DataExchange path, clearing any stale
' request before starting it. On each RegChanged event the handler reads, clears and forwards the
' Contact_Open value, and Stop_Exchanging stops and releases the monitor. Two shared checks read
' the Enabled and Hide flags, each defaulting to "0" and therefore to False.
Imports Microsoft.Win32
Imports RegistryUtils

''' <summary>
''' Lets the CTI client ask the CRM to open a contact. The client writes its request into
''' Contact_Open under DataExchange\braraVio. A RegistryMonitor watches that key, and each
''' non-empty request is handled once and then blanked.
''' </summary>
Public Class clsCTI_Client_DataExchange

    ''' <summary>
    ''' Without this interface Start_Exchanging does nothing, so an instance built with Nothing
    ''' never watches the registry.
    ''' </summary>
    Private oIbraraVioFunctionalityForCTIClient As IbraraVioFunctionalityForCTIClient

    WithEvents oRegistryMonitor As RegistryMonitor

    Private Const sRegistryPath_SubKey As String = "DataExchange\braraVio"
    Private ReadOnly Property RegistryPath() As String
        Get
            Dim sResult As String = String.Empty
            Dim sTmpPathAndValue As String = String.Empty
            Try
                ' Registry.CurrentUser.Name supplies the "HKEY_CURRENT_USER" root, so the
                ' result is a full path: root\CTI_ClientReg\DataExchange\braraVio. If
                ' CTI_ClientReg started with a backslash, Path.Combine would drop the root.
                sResult = System.IO.Path.Combine(System.IO.Path.Combine(Registry.CurrentUser.Name, modRegistry_CTI_Client.CTI_ClientReg), sRegistryPath_SubKey)
            Catch ex As Exception
                modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            End Try
            Return sResult
        End Get
    End Property

    Friend Shared Function Check_Enabled() As Boolean
        Dim bResult As Boolean = False
        Try
            ' CBool converts the registry text: "0" gives False, a non-zero number such as "1"
            ' gives True, and "True" or "False" also convert. Any other text throws and is caught,
            ' which leaves the result False.
            bResult = CBool(braraVio.Phone.modRegistry_CTI_Client.GetRegValueHKCU_CTI_Client("braraVio", "Enabled", "0"))
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
        Return bResult
    End Function

    Friend Shared Function Check_Hide() As Boolean
        Dim bResult As Boolean = False
        Try
            bResult = CBool(braraVio.Phone.modRegistry_CTI_Client.GetRegValueHKCU_CTI_Client("braraVio", "Hide", "0"))
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
        Return bResult
    End Function

    Private Sub Monitor_Create_And_Start()
        Try
            ' The monitor takes the full root-qualified path from RegistryPath, while the get and
            ' clear helpers pass only the subkey relative to CTI_ClientReg; both must resolve to
            ' the same key.
            oRegistryMonitor = New RegistryMonitor(RegistryPath)
            ' Clearing before starting discards any request left over from an earlier session, so
            ' it is not acted on once monitoring begins.
            Contact_Open_Param_Clear()
            oRegistryMonitor.Start()
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Private Sub Monitor_Stop_And_Delete()
        Try
            If Not oRegistryMonitor Is Nothing Then
                oRegistryMonitor.Stop()
            End If
            ' Setting a WithEvents field to Nothing also detaches the RegChanged handler from the
            ' old monitor.
            oRegistryMonitor = Nothing
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Private Function Contact_Open_Param_Get() As String
        Dim sResult As String = String.Empty
        Try
            sResult = braraVio.Phone.modRegistry_CTI_Client.GetRegValueHKCU_CTI_Client(sRegistryPath_SubKey, "Contact_Open", "")
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
        Return sResult
    End Function

    Private Function Contact_Open_Param_Clear() As String
        Dim sResult As String = String.Empty
        Try
            braraVio.Phone.modRegistry_CTI_Client.WriteRegValueHKCU_CTI_Client(sRegistryPath_SubKey, "Contact_Open", "")
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
        Return sResult
    End Function

    Private Sub Contact_Open(ByVal _sContactNumber As String)
        Try
            If Not oIbraraVioFunctionalityForCTIClient Is Nothing Then
                oIbraraVioFunctionalityForCTIClient.ContactNumber_Try_Open_In_braraVio_App(_sContactNumber)
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Private Sub oRegistryMonitor_RegChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles oRegistryMonitor.RegChanged
        Dim sContactNumberFromRegistry As String = String.Empty
        Try
            sContactNumberFromRegistry = Contact_Open_Param_Get()
            If sContactNumberFromRegistry <> String.Empty Then
                ' Clearing before opening means a later change event during the open reads "" and
                ' cannot handle the same number twice. If the clear itself is reported as a
                ' change, the re-entered handler finds "" and does nothing.
                Contact_Open_Param_Clear()
                Contact_Open(sContactNumberFromRegistry)
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Friend Sub Start_Exchanging()
        Try
            If Not oIbraraVioFunctionalityForCTIClient Is Nothing Then
                Monitor_Create_And_Start()
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Safe to call when exchanging never started, because Monitor_Stop_And_Delete checks for a
    ''' missing monitor; call it before Start_Exchanging runs again so the previous monitor is
    ''' stopped first.
    ''' </summary>
    Friend Sub Stop_Exchanging()
        Try
            Monitor_Stop_And_Delete()
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Friend Sub New(ByVal _oIbraraVioFunctionalityForCTIClient As IbraraVioFunctionalityForCTIClient)
        Try
            oIbraraVioFunctionalityForCTIClient = _oIbraraVioFunctionalityForCTIClient
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

End Class
