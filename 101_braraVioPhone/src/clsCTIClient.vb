' Keeps the state of at most one phone call and turns text messages from a registry watcher into
' CallAdded, CallChanged and CallRemoved events. Each RegistryChanged notification is classified
' by keyword, wrapped in a clsCTIClientRegistry_Param and routed to the incoming, connected or
' removed handler, which rewrites structCall through SetCall. MakeCall, Answer and Drop run the
' other way: they check or change local state and then write a command string back through the
' registry object. Init must run before those commands, and UnInit ends any active call before
' releasing the registry object. The CTI call id kept next to the call matches later messages to
' the current call.
Imports System.Runtime.InteropServices

<ComVisible(False)> _
Friend Class clsCTIClient

    Private Const gcMod As String = "clsCTIClientRegistry"
    ''' <summary>
    ''' The one call record held by this client. A call is taken to exist while its inbound or
    ''' outbound flag is set, and Call_Data_Clear resets it between calls.
    ''' </summary>
    Private structCall As clsPhoneFunctions.sCall
    ''' <summary>
    ''' Call id reported by the CTI side for the current call. It stays empty while a call started
    ''' by MakeCall has not yet been confirmed, and later messages are matched against it.
    ''' </summary>
    Private sCTI_CallId As String
    ' Used ONLY for COMPARISON.
    Private Const EMPTY_CTI_CALL_ID As String = ""
    ''' <summary>
    ''' Counter for local call ids. Shown code only increments it, so each call added in the life of
    ''' this instance gets a new number.
    ''' </summary>
    Private nCallId As Long = 0


    ''' <summary>
    ''' Declared WithEvents so that oCTIClientRegistry_RegistryChanged receives its notifications.
    ''' It is set in Init and reset to Nothing in UnInit.
    ''' </summary>
    Private WithEvents oCTIClientRegistry As clsCTIClientRegistry


    ''' <summary>
    ''' Handlers receive the value returned by peldeVex_Call rather than the structCall field
    ''' itself.
    ''' </summary>
    Friend Event CallAdded(ByRef structCall As clsPhoneFunctions.sCall)
    Friend Event CallChanged(ByRef structCall As clsPhoneFunctions.sCall)
    Friend Event CallRemoved(ByRef structCall As clsPhoneFunctions.sCall)


    Private sProviderName As String = "ROMICO CTI"
    ''' <summary>
    ''' Source of the local line's number, which SetCall uses as the caller or the called side
    ''' depending on direction.
    ''' </summary>
    Private oCTILineName As clsCTILineName

    ''' <summary>
    ''' Returns an empty string when oCTILineName was not created, so the local side of a call is
    ''' then left blank.
    ''' </summary>
    Friend ReadOnly Property LineName() As String
        Get
            LineName = String.Empty
            Try

                If Not (oCTILineName Is Nothing) Then
                    LineName = oCTILineName.LineName
                End If 'oCTILineName IsNot Nothing

            Catch ex As Exception
                ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            End Try
        End Get
    End Property

    Friend ReadOnly Property ProviderName() As String
        Get
            ProviderName = String.Empty
            Try
                ProviderName = sProviderName
            Catch ex As Exception
                ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Only the line name is created here. The registry link is created later by Init.
    ''' </summary>
    Public Sub New()
        Try
            oCTILineName = New clsCTILineName
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the current call. If the copy fails, it returns a freshly constructed instance
    ''' instead.
    ''' </summary>
    Friend ReadOnly Property peldeVex_Call() As clsPhoneFunctions.sCall
        Get
            Dim structCallTmp As New clsPhoneFunctions.sCall
            Try
                structCallTmp = structCall
            Catch ex As Exception
                ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            End Try
            peldeVex_Call = structCallTmp
        End Get
    End Property

#Region "Translator core"

    ''' <summary>
    ''' GetRegMessage only produces Connected, Remove, Incomming and UnKnown. The MakeCall, Answer
    ''' and Drop values reach empty cases in the dispatcher.
    ''' </summary>
    Friend Enum eRegMsg
        ecsIncomming
        ecsConnected
        ecsRemove
        ecsMakeCall
        ecsAnswer
        ecsDrop
        ecsUnKnown
    End Enum

#Region "Initialize"
    ''' <summary>
    ''' Creates and starts the registry link. MakeCall, Answer and Drop all write through this
    ''' object, so they depend on this call.
    ''' </summary>
    Friend Sub Init()
        Try

            oCTIClientRegistry = New clsCTIClientRegistry
            oCTIClientRegistry.Init()

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' The call is cleared before the link goes away, so listeners get CallRemoved for an active
    ''' call. A second UnInit finds Nothing and does nothing.
    ''' </summary>
    Friend Sub UnInit()
        Try

            If oCTIClientRegistry IsNot Nothing Then
                Call_Removed_Set()

                oCTIClientRegistry.UnInit()
                oCTIClientRegistry = Nothing
            End If  'oCTIClientRegistry IsNot Nothing

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Private Sub SetCall(ByVal sNum As String _
                             , ByVal bIncoming As Boolean _
                             , ByVal bOutgoing As Boolean _
                             , ByVal nStatus As TMCall.etmCallState _
                             , ByVal sId As String _
                             , ByVal bIsMyMakeCall As Boolean _
                             , ByVal _sCTI_CallId As String)
        Try
            If bIncoming And bOutgoing Then
                structCall.sCalledPhoneNum = ""
                structCall.sCallerPhoneNum = ""
            ElseIf Not bIncoming And Not bOutgoing Then
                structCall.sCalledPhoneNum = ""
                structCall.sCallerPhoneNum = ""
            ElseIf bIncoming And Not bOutgoing Then
                structCall.sCalledPhoneNum = LineName
                structCall.sCallerPhoneNum = sNum
            ElseIf bOutgoing And Not bIncoming Then
                structCall.sCalledPhoneNum = sNum
                structCall.sCallerPhoneNum = LineName
            Else
                structCall.sCalledPhoneNum = ""
                structCall.sCallerPhoneNum = ""
            End If

            ' No conference, hold or transfer is offered for any call.
            structCall.bCanConference = False
            structCall.bCanHold = False
            structCall.bCanTransfer = False


            ' The start time resets only when the local id changes. Updates that pass the existing
            ' sId, such as a Connected message, keep the time set when the call was offered or
            ' dialled.
            If structCall.sId <> sId Then
                structCall.sId = sId
                structCall.dtBegin = Now()
            End If

            structCall.bIsMyMakeCall = False
            structCall.bInbound = bIncoming
            structCall.bOutbound = bOutgoing
            structCall.nStatus = nStatus

            ' The CTI id is stored even when empty, which marks a call that has not yet been
            ' confirmed by the CTI side.
            sCTI_CallId = _sCTI_CallId

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

#End Region 'Initialize

    ''' <summary>
    ''' Pre-increments the counter, so the first call gets "1", the next "2", and so on.
    ''' </summary>
    Private Function GetNewCallId() As String
        GetNewCallId = ""
        Try

            nCallId = nCallId + 1
            GetNewCallId = nCallId.ToString
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            GetNewCallId = ""
        End Try
    End Function

#Region "Registry working"

    ''' <summary>
    ''' Classifies a message by the first keyword found, checked in the order Connected,
    ''' RemovedCall, IncomingCall. Every occurrence of that keyword is removed and the rest is
    ''' trimmed into sParam, so "IncomingCall 123" yields sParam "123". Unmatched text still returns
    ''' True, with UnKnown and an empty parameter.
    ''' </summary>
    Private Function GetRegMessage(ByVal sValue As String _
                                   , ByRef enumRegMsg As eRegMsg _
                                   , ByRef sParam As String _
                                   ) As Boolean
        GetRegMessage = False
        Try
            ' InStr returns a position, which is treated as True whenever it is greater than zero.
            If InStr(sValue, "Connected") Then
                enumRegMsg = eRegMsg.ecsConnected
                sParam = Trim(Replace(sValue, "Connected", ""))

            ElseIf InStr(sValue, "RemovedCall") Then
                enumRegMsg = eRegMsg.ecsRemove
                sParam = Trim(Replace(sValue, "RemovedCall", ""))

            ElseIf InStr(sValue, "IncomingCall") Then
                enumRegMsg = eRegMsg.ecsIncomming
                sParam = Trim(Replace(sValue, "IncomingCall", ""))


            Else
                enumRegMsg = eRegMsg.ecsUnKnown
                sParam = ""
            End If
            GetRegMessage = True
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            GetRegMessage = False
        End Try
    End Function

#End Region 'Registry working

#Region "Event processing"

    ''' <summary>
    ''' If no call exists, the connection is taken as an outgoing call that was not started through
    ''' MakeCall. It is added with a new local id and Connected status.
    ''' </summary>
    Private Sub ConnectedInfo_Received(ByVal _oParam As clsCTIClientRegistry_Param)
        Try
            If Call_Exist() Then
                ' Existing CALL => Status change to connected: Or remain connected with changed phone number

                ' Later CTI sends us the actual CallId => we complete it now
                ' Later CTI sends us the actual phone number when replacing temporary ones (translit symbols)
                ' => we change the displayed number now
                Call_PhoneNumber_And_Status_And_CallId_Set_And_View_Update(_oParam, TMCall.etmCallState.etmcsConnected)
            Else
                Call_Outging_Add_And_View_Update(_oParam.PhoneNumber, _oParam.CallId, TMCall.etmCallState.etmcsConnected)
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub


    ''' <summary>
    ''' Call_Data_Clear sets both flags False, which is what makes this return False after a call
    ''' ends.
    ''' </summary>
    Private Function Call_Exist() As Boolean
        Call_Exist = False
        Try
            If structCall.bInbound Or structCall.bOutbound Then
                Call_Exist = True
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

#Region "Updating the call"

    ''' <summary>
    ''' Acts only on the current call, either when the CTI id matches or when no id has been stored
    ''' yet. In the second case the id from the message is adopted here. Direction and local id are
    ''' passed back unchanged, so only the number, the status and the CTI id change. A Connected
    ''' message for some other CTI id is dropped without an event.
    ''' </summary>
    Private Sub Call_PhoneNumber_And_Status_And_CallId_Set_And_View_Update(ByVal _oParam As clsCTIClientRegistry_Param, _
                                                                           ByVal _nStatus As TMCall.etmCallState)
        Try
            If Call_With_CTI_CallId_Exist(_oParam.CallId) _
            OrElse Call_With_Empty_CTI_CallId_Exist() Then
                ' Call with CTI_CallId exists    
                ' OR
                ' No CTI_CallId have come for now but a CALL EXISTS WITH EMPTY CTI_CallId
                SetCall(_oParam.PhoneNumber _
                                 , structCall.bInbound _
                                 , structCall.bOutbound _
                                 , _nStatus _
                                 , structCall.sId _
                                 , structCall.bIsMyMakeCall _
                                 , _oParam.CallId)
                RaiseEvent CallChanged(peldeVex_Call)
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub


    ''' <summary>
    ''' Returns False when no call exists, even if the ids would be equal.
    ''' </summary>
    Private Function Call_With_CTI_CallId_Exist(ByVal _sCTI_CallId As String) As Boolean
        Call_With_CTI_CallId_Exist = False

        Try
            If Call_Exist() Then
                If sCTI_CallId = _sCTI_CallId Then
                    Call_With_CTI_CallId_Exist = True
                End If
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try

    End Function


    ''' <summary>
    ''' Matches a call started by MakeCall whose CTI id has not arrived yet.
    ''' </summary>
    Private Function Call_With_Empty_CTI_CallId_Exist() As Boolean
        Call_With_Empty_CTI_CallId_Exist = False

        Try
            If Call_Exist() Then
                If sCTI_CallId = EMPTY_CTI_CALL_ID Then
                    Call_With_Empty_CTI_CallId_Exist = True
                End If
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try

    End Function


    ''' <summary>
    ''' Used both by MakeCall, with no CTI id and RingBack status, and by ConnectedInfo_Received,
    ''' with the received id and Connected status. Either way a new local id is assigned and
    ''' CallAdded is raised.
    ''' </summary>
    Private Sub Call_Outging_Add_And_View_Update(ByVal _sPhoneNumber As String, ByVal _sCallId As String, _
                                                 ByVal _nStatus As TMCall.etmCallState)
        Try

            SetCall(_sPhoneNumber _
                        , False _
                        , True _
                        , _nStatus _
                        , GetNewCallId() _
                        , True _
                        , _sCallId)

            RaiseEvent CallAdded(peldeVex_Call)


        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

#End Region 'Updating the call

    ''' <summary>
    ''' Any incoming message is ignored while a call exists, whether it repeats the current call or
    ''' belongs to a different one.
    ''' </summary>
    Private Sub Incoming_Info_Received(ByVal _oParam As clsCTIClientRegistry_Param)
        Try
            ' Check incoming call is actually the repeated coming-type REGISTER message of the same incoming call
            If Not Call_Exist() Then
                Call_Incoming_Add_And_View_Update(_oParam)
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub


    ''' <summary>
    ''' Offering status is what Answer later checks before it sends its command.
    ''' </summary>
    Private Sub Call_Incoming_Add_And_View_Update(ByVal _oParam As clsCTIClientRegistry_Param)
        Try

            SetCall(_oParam.PhoneNumber _
                        , True _
                        , False _
                        , TMCall.etmCallState.etmcsOffering _
                        , GetNewCallId() _
                        , False _
                        , _oParam.CallId)

            RaiseEvent CallAdded(peldeVex_Call)

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub


    ''' <summary>
    ''' A removal notice that matches neither the stored CTI id nor an unconfirmed call is ignored,
    ''' so another call's removal cannot end the current one.
    ''' </summary>
    Private Sub Removed_Info_Received(ByVal _oParam As clsCTIClientRegistry_Param)
        Try
            If Call_With_CTI_CallId_Exist(_oParam.CallId) _
            OrElse Call_With_Empty_CTI_CallId_Exist() Then
                ' Call with CTI_CallId exists    
                ' OR
                ' No CTI_CallId have come for now but a CALL EXISTS WITH EMPTY CTI_CallId

                Call_Removed_Set()
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub


    ''' <summary>
    ''' The status is set to Disconnected before the event, so listeners see the ended state before
    ''' Call_Data_Clear blanks the record.
    ''' </summary>
    Private Sub Call_Disconnected_Set_And_View_Update()
        Try

            structCall.nStatus = TMCall.etmCallState.etmcsDisconnected
            RaiseEvent CallRemoved(peldeVex_Call)

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub


    ''' <summary>
    ''' Clearing both direction flags ends the call for Call_Exist. The empty sId makes the next
    ''' SetCall with a new id reset dtBegin.
    ''' </summary>
    Private Sub Call_Data_Clear()
        Try

            SetCall(String.Empty _
                        , False _
                        , False _
                        , TMCall.etmCallState.etmcsDisconnected _
                        , String.Empty _
                        , False _
                        , "")

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub


    ''' <summary>
    ''' Parses the message, builds the parameter object and routes it. The parameter object is built
    ''' even for UnKnown messages, with an empty string.
    ''' </summary>
    Private Sub oCTIClientRegistry_RegistryChanged(ByVal sValue As String) Handles oCTIClientRegistry.RegistryChanged
        Dim enumRegMsg As eRegMsg = eRegMsg.ecsUnKnown
        Dim sParam As String = ""

        Dim oParam As clsCTIClientRegistry_Param = Nothing

        Try


            If GetRegMessage(sValue, enumRegMsg, sParam) Then
                oParam = New clsCTIClientRegistry_Param(sParam)

                Select Case enumRegMsg
                    Case eRegMsg.ecsMakeCall
                    Case eRegMsg.ecsAnswer
                    Case eRegMsg.ecsDrop
                    Case eRegMsg.ecsUnKnown

                    Case eRegMsg.ecsConnected
                        ConnectedInfo_Received(oParam)

                    Case eRegMsg.ecsIncomming
                        Incoming_Info_Received(oParam)

                    Case eRegMsg.ecsRemove
                        Removed_Info_Received(oParam)
                End Select

            End If 'GetRegMessage(sValue, enumRegMsg, sParam) Then

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

#End Region 'Event processing

#Region "IO"

    ''' <summary>
    ''' Refuses to dial while any call exists. The call is added locally in RingBack state and
    ''' CallAdded is raised before the "call &lt;number&gt;" command is written. The CTI id is
    ''' filled in by a later Connected message.
    ''' </summary>
    Friend Function MakeCall(ByVal sNumber As String) As Boolean
        MakeCall = False

        Try

            ' Make call only if absent existing call
            If Not Call_Exist() Then
                Call_Outging_Add_And_View_Update(sNumber, EMPTY_CTI_CALL_ID, TMCall.etmCallState.etmcsRingBack)
                oCTIClientRegistry.WriteRegistry("call " & sNumber)
                MakeCall = True
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try


    End Function


    ''' <summary>
    ''' Sends "answer" only for an inbound call still offering. Local status is not changed here and
    ''' becomes Connected when the matching Connected message arrives.
    ''' </summary>
    Friend Function Answer() As Boolean
        Answer = False

        Try

            If Call_Offering_Exist() Then
                oCTIClientRegistry.WriteRegistry("answer")
                Answer = True
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try

    End Function


    Private Function Call_Offering_Exist() As Boolean
        Call_Offering_Exist = False
        Try
            If Call_Exist() Then
                If structCall.bInbound Then
                    If structCall.nStatus = TMCall.etmCallState.etmcsOffering Then
                        Call_Offering_Exist = True
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function


    ''' <summary>
    ''' The call is cleared locally before "dropcall" is written. A later RemovedCall message then
    ''' finds no call and changes nothing.
    ''' </summary>
    Friend Function Drop() As Boolean
        Drop = False

        Try

            If Call_Exist() Then
                Call_Removed_Set()
                oCTIClientRegistry.WriteRegistry("dropcall")
                Drop = True
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try

    End Function

#End Region 'io

    ''' <summary>
    ''' Shared by Drop, UnInit and Removed_Info_Received. With no call present it raises nothing, so
    ''' a repeated removal does not produce a second CallRemoved.
    ''' </summary>
    Private Sub Call_Removed_Set()
        Try
            If Call_Exist() Then
                Call_Disconnected_Set_And_View_Update()
                Call_Data_Clear()
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

#End Region 'Translator core


End Class
