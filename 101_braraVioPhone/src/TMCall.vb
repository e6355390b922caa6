' Wraps one SolsaNor TAPI call and turns its telephony state into the simpler etmCallState values
' and an address, raising events when either changes. Assigning TAPICall runs Refresh, which maps
' the TAPI state, falls back on the call origin, picks the connected, called or caller ID, and
' then notifies listeners and gEngine. During the first Refresh after construction, mbFirstRefresh
' stops the state events and, unless the provider allows address changes, the address event. The
' call-control functions act either on this call or on a sibling call, found by scanning the
' line's calls and looking up its key in gEngine.TMCalls.
Option Strict Off
Option Explicit On

Imports SolsaNor
<System.Runtime.InteropServices.ProgId("TMCall_NET.TMCall")> _
<System.Runtime.InteropServices.ComVisible(False)> _
Friend Class TMCall

    Private Const mcModuleName As String = "TMCall"

    ''' <summary>
    ''' Last address stored by Refresh; the setter compares against it so an unchanged address
    ''' raises nothing.
    ''' </summary>
    Private mstrAddress As String
    Private mTAPICall As SolsaNor.TAPICall
    Private mTAPI As SolsaNor.TAPI
    ''' <summary>
    ''' Zero until a state is first assigned, which is what Refresh's origin fallback tests for.
    ''' </summary>
    Private mState As etmCallState
    ''' <summary>
    ''' Set by the Address and State setters only when a value actually changes; cleared at the
    ''' start of each Refresh so it reflects that pass alone.
    ''' </summary>
    Private mbChanged As Boolean
    ''' <summary>
    ''' True from construction until the end of the first Refresh; while set, the State setter
    ''' raises no events and Refresh skips CallChanged.
    ''' </summary>
    Private mbFirstRefresh As Boolean

    Friend Event AddressChanged(ByVal NewAddress As String, ByVal CallState As etmCallState)
    Friend Event Busy()
    Friend Event CallChanged()
    Friend Event Connected()
    Friend Event Conferenced()
    Friend Event Disconnected()
    Friend Event OnHold()
    Friend Event ProcedingOrRingBack()

    Friend Property Address() As String
        Get
            Address = mstrAddress
        End Get
        Set(ByVal Value As String)
            If mstrAddress <> Value Then
                mstrAddress = Value
                ' On the first refresh the address event fires only if the line's provider allows
                ' address changes; on later refreshes it fires for every change.
                If (Not mbFirstRefresh) Or mTAPICall.Line.Provider.get_AllowAddressChange() Then
                    RaiseEvent AddressChanged(Value, mState)
                End If
                mbChanged = True
            End If
        End Set
    End Property


    Friend ReadOnly Property CanConference() As Boolean
        Get
            ' A conference needs the same held-plus-active call pair as a transfer, plus the
            ' line's conference switch.
            CanConference = TMLine.EnableConference AndAlso CanTransfer
        End Get
    End Property

    Friend ReadOnly Property CanTransfer() As Boolean
        Get
            If Not TMLine.EnableTransfer Then
                CanTransfer = False
            Else
                If HeldCall Is Nothing Then
                    CanTransfer = False
                Else
                    ' A transfer needs a held call and another call on the line that is either
                    ' connected or ringing back; And here evaluates both lookups, with no
                    ' short-circuit.
                    CanTransfer = Not ((ConnectedCall Is Nothing) And (RingbackCall Is Nothing))
                End If
            End If
        End Get
    End Property

    Friend ReadOnly Property CanHold() As Boolean
        Get
            CanHold = TMLine.EnableHold
        End Get
    End Property

    Friend ReadOnly Property RingbackCall() As TMCall
        Get
            Dim ThisTAPICall As SolsaNor.TAPICall

            ' Returns the first call on this line in ring-back state, which may be this call,
            ' mapped to its TMCall; the result is Nothing if none is found or the key is absent
            ' from gEngine.TMCalls.
            For Each ThisTAPICall In mTAPICall.Line.Calls
                If ThisTAPICall.CallState = SolsaNor.eTAPILineCallStates.tplcsRingBack Then
                    RingbackCall = gEngine.TMCalls.Item(ThisTAPICall.Key)
                    Exit Property
                End If
            Next ThisTAPICall

        End Get
    End Property

    Friend ReadOnly Property ConnectedCall() As TMCall
        Get
            Dim ThisTAPICall As SolsaNor.TAPICall

            ' Exit For has the same effect as Exit Property here, since nothing follows the loop.
            For Each ThisTAPICall In mTAPICall.Line.Calls
                If ThisTAPICall.CallState = SolsaNor.eTAPILineCallStates.tplcsConnected Then
                    ConnectedCall = gEngine.TMCalls.Item(ThisTAPICall.Key)
                    Exit For
                End If
            Next ThisTAPICall

        End Get
    End Property

    Friend ReadOnly Property HeldCall() As TMCall
        Get
            Dim ThisTAPICall As SolsaNor.TAPICall
            For Each ThisTAPICall In mTAPICall.Line.Calls
                ' CallState is tested bitwise against the three hold flags, so any state sharing a
                ' bit with them counts as held.
                If ThisTAPICall.CallState And (eTAPILineCallStates.tplcsOnHold Or eTAPILineCallStates.tplcsOnHoldPendConf Or
                    eTAPILineCallStates.tplcsOnHoldPendTransfer) Then
                    HeldCall = gEngine.TMCalls.Item(ThisTAPICall.Key)
                    Exit Property
                End If
            Next ThisTAPICall
        End Get
    End Property

    Friend ReadOnly Property Key() As String
        Get
            Key = mTAPICall.Key
        End Get
    End Property

    Friend ReadOnly Property Origin() As etmCallOrigin
        Get
            ' IIf returns Object, hence the CType back to the enum.
            Origin = CType(IIf(mTAPICall.IsOutGoingCall, etmCallOrigin.etmcoOutbound, etmCallOrigin.etmcoInbound), etmCallOrigin)
        End Get
    End Property

    Friend Property State() As etmCallState
        Get
            State = mState
        End Get
        Set(ByVal Value As etmCallState)
            ' If the callstate has changed then raise the appropriate event
            If Value <> mState Then
                mState = Value
                ' During the first refresh the new state is stored and mbChanged is set, but no
                ' event is raised, so a call's starting state is not reported as a transition.
                If Not mbFirstRefresh Then
                    Select Case Value
                        Case etmCallState.etmcsBusy
                            RaiseEvent Busy()

                        Case etmCallState.etmcsConferenced
                            RaiseEvent Conferenced()

                        Case etmCallState.etmcsConnected
                            RaiseEvent Connected()

                        Case etmCallState.etmcsDisconnected
                            RaiseEvent Disconnected()

                        Case etmCallState.etmcsOnHold
                            RaiseEvent OnHold()

                        ' Offering and Dialing have no case here and raise no state event.
                        Case etmCallState.etmcsProceeding, etmCallState.etmcsRingBack
                            RaiseEvent ProcedingOrRingBack()
                    End Select
                End If
                mbChanged = True
            End If
        End Set
    End Property


    Friend Property TAPICall() As SolsaNor.TAPICall
        Get
            TAPICall = mTAPICall
        End Get
        Set(ByVal Value As SolsaNor.TAPICall)
            ' Attaching a call refreshes it at once, so state and address are filled in
            ' immediately; the first such assignment is the quiet first refresh.
            mTAPICall = Value
            Refresh()
        End Set
    End Property

    Friend ReadOnly Property TMLine() As TMLine
        Get
            ' Get the TMLine that this TMCall is for
            TMLine = gEngine.TMLines.Item(mTAPICall.Line.Key)
        End Get
    End Property

    Friend Function CallAnswer() As Boolean
        ' Answering takes a different TAPI action depending on the current state; the result is
        ' True when one succeeds and False for states not listed, such as Busy or Dialing.
        Select Case mTAPICall.CallState
            Case SolsaNor.eTAPILineCallStates.tplcsOffering, SolsaNor.eTAPILineCallStates.tplcsAccepted

                If mTAPICall.LineAnswer() Then CallAnswer = True

            Case SolsaNor.eTAPILineCallStates.tplcsConferenced

                ' If this callstate exists then the controller
                ' should have allready got the connectedcall
                ' set up to be swapped by the PreAnswer action.

                If mTAPICall.LineAnswer() Then
                    ' If a plain answer fails, taking the call off hold is tried next.
                    CallAnswer = True
                ElseIf mTAPICall.LineUnHold Then
                    CallAnswer = True
                End If

            Case SolsaNor.eTAPILineCallStates.tplcsConnected

                ' An already connected call counts as answered without any TAPI action.
                CallAnswer = True

            Case SolsaNor.eTAPILineCallStates.tplcsOnHold

                'Try to swap it with connectedcall
                If mTAPICall.LineSwapHold Then
                    CallAnswer = True
                ElseIf mTAPICall.LineUnHold Then
                    CallAnswer = True
                ElseIf mTAPICall.LineAnswer Then
                    ' The fallbacks run in order and stop at the first that succeeds.
                    CallAnswer = True
                End If

            Case SolsaNor.eTAPILineCallStates.tplcsOnHoldPendConf, SolsaNor.eTAPILineCallStates.tplcsOnHoldPendTransfer

                ' this part comes from OnEventCallState after LineSwapHold()
                If mTAPICall.LineSwapHold Then
                    CallAnswer = True
                ElseIf mTAPICall.LineUnHold Then
                    CallAnswer = True
                ElseIf mTAPICall.LineAnswer() Then
                    CallAnswer = True
                End If

        End Select
    End Function

    Friend Function CallConference() As Boolean
        ' Any error in the lookup or the transfer jumps to the empty handler, so the function
        ' returns False instead of raising.
        On Error GoTo L_CallConference
        If Not HeldCall Is Nothing Then
            ' The conference is completed on the held call, not on this one; with no held call the
            ' result stays False.
            CallConference = HeldCall.TAPICall.LineCompleteTransfer(,
                SolsaNor.eTAPILineTransferMode.tptCONFERENCE)
        End If
        GoTo NormalExit
L_CallConference:
NormalExit:
    End Function

    Friend Function CallDrop() As Boolean
        CallDrop = mTAPICall.LineDrop()
    End Function

    Friend Function CallGenerateDigits(ByRef Digits As String) As Boolean
        ' Sends the digits as DTMF tones.
        CallGenerateDigits = mTAPICall.LineGenerateDigits(Digits, SolsaNor.eTAPILineDigitMode.tpdmDTMF, 0)
    End Function

    Friend Function CallHold() As Boolean
        CallHold = mTAPICall.LineHold()
    End Function

    Friend Function CallRedirect(ByRef Address As String) As Boolean
        CallRedirect = mTAPICall.LineRedirect(Address)
    End Function

    Friend Function CallTransferMe() As Boolean
        On Error GoTo L_CallTransferMe
        ' Blind-transfers this call itself, reached through the TAPICall property rather than the
        ' field; errors end in False.
        CallTransferMe = TAPICall.LineCompleteTransfer(,
                SolsaNor.eTAPILineTransferMode.tptBLINDTRANSFER)
        GoTo NormalExit
L_CallTransferMe:
NormalExit:
    End Function

    Friend Function CallTransfer() As Boolean
        On Error GoTo L_CallTransfer
        If Not HeldCall Is Nothing Then
            ' Unlike CallTransferMe, the blind transfer is completed on the held call found on the
            ' line.
            CallTransfer = HeldCall.TAPICall.LineCompleteTransfer(,
                SolsaNor.eTAPILineTransferMode.tptBLINDTRANSFER)
        End If
        GoTo NormalExit

L_CallTransfer:
NormalExit:
    End Function

    Friend Sub SetConnected()
        ' Raises Connected directly, without changing State or going through Refresh.
        RaiseEvent Connected()
    End Sub

    Private Sub Refresh()
        ' There is nothing to map until a TAPI call is attached.
        If mTAPICall Is Nothing Then Exit Sub

        mbChanged = False

        With mTAPICall
            ' Set the State

            Select Case .CallState
                ' Accepted is reported as Offering, so an accepted but unanswered call still looks
                ' like it is ringing in.
                Case SolsaNor.eTAPILineCallStates.tplcsAccepted
                    State = etmCallState.etmcsOffering

                Case SolsaNor.eTAPILineCallStates.tplcsBusy
                    State = etmCallState.etmcsBusy

                Case SolsaNor.eTAPILineCallStates.tplcsConferenced
                    State = etmCallState.etmcsConferenced

                Case SolsaNor.eTAPILineCallStates.tplcsConnected
                    State = etmCallState.etmcsConnected

                Case SolsaNor.eTAPILineCallStates.tplcsDialTone, SolsaNor.eTAPILineCallStates.tplcsDialling
                    State = etmCallState.etmcsDialing

                Case SolsaNor.eTAPILineCallStates.tplcsProceeding
                    State = etmCallState.etmcsProceeding

                Case SolsaNor.eTAPILineCallStates.tplcsRingBack
                    State = etmCallState.etmcsRingBack

                Case SolsaNor.eTAPILineCallStates.tplcsDisconnected
                    State = etmCallState.etmcsDisconnected

                Case SolsaNor.eTAPILineCallStates.tplcsOffering
                    State = etmCallState.etmcsOffering

                ' All three hold variants become OnHold here; only HeldCall still tells them
                ' apart, by flag.
                Case SolsaNor.eTAPILineCallStates.tplcsOnHold,
                      SolsaNor.eTAPILineCallStates.tplcsOnHoldPendConf,
                      SolsaNor.eTAPILineCallStates.tplcsOnHoldPendTransfer
                    State = etmCallState.etmcsOnHold
            End Select

            ' If the state was undefined then use the origin of the call

            If State = 0 Then
                ' Origin is a flag set tested bitwise, and the inbound bit wins if both bits are
                ' present.
                If .get_Origin() And SolsaNor.eTAPILineCallOrigin.tplcoInbound Then

                    ' Can't tell the difference between Offering this would be dialing
                    State = etmCallState.etmcsOffering

                ElseIf .get_Origin() And SolsaNor.eTAPILineCallOrigin.tplcoOutbound Then
                    State = etmCallState.etmcsDialing
                End If
            End If

            ' Set the Address

            If Len(.get_ConnectedID()) Then
                ' A non-empty connected ID always takes priority; for example, an outbound call
                ' without one shows its CalledID instead.
                Address = mTAPICall.get_ConnectedID()
            ElseIf .get_Origin() And SolsaNor.eTAPILineCallOrigin.tplcoOutbound Then
                Address = mTAPICall.CalledID
            ' Internal, external or inbound calls fall back on the caller ID; if no branch
            ' matches, Address keeps its earlier value.
            ElseIf .get_Origin() And (SolsaNor.eTAPILineCallOrigin.tplcoInternal Or
                             SolsaNor.eTAPILineCallOrigin.tplcoExternal Or
                             SolsaNor.eTAPILineCallOrigin.tplcoInbound) Then
                Address = mTAPICall.CallerID
            End If

        End With
        ' If changed and this isn't the first refresh then update the server
        If mbFirstRefresh = False Then
            If mbChanged Then
                RaiseEvent CallChanged()
                gEngine.RaiseCallChanged((Me))
            End If
        End If
        ' Cleared last, so the setters above still saw the first-refresh flag during this pass.
        mbFirstRefresh = False
    End Sub
    ''' <summary>
    ''' Lets other code rerun Refresh against the currently attached TAPI call.
    ''' </summary>
    Friend Sub RequestRefresh()
        Refresh()
    End Sub

    Private Sub Class_Initialize_Renamed()
        ' Marks the next Refresh as the quiet initial one.
        mbFirstRefresh = True
    End Sub
    Friend Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Friend Enum etmCallOrigin As Integer
        etmcoInbound = 1
        etmcoOutbound = 2
    End Enum

    ''' <summary>
    ''' Zero is not a member and is read by Refresh as not yet set.
    ''' </summary>
    Friend Enum etmCallState As Integer
        etmcsOffering = 1
        etmcsDialing = 2
        etmcsBusy = 3
        etmcsConnected = 4
        etmcsOnHold = 5
        etmcsConferenced = 6
        etmcsDisconnected = 7
        etmcsProceeding = 8
        etmcsRingBack = 9
        ' The names that the active calls and the protocol list use as well: dial tone is reported
        ' as Dialing (see Refresh); the other four states are never set by Refresh.
        etmcsDialtone = etmcsDialing
        etmcsOnHoldPendingConf = 10
        etmcsOnHoldPendingTransfer = 11
        etmcsIdle = 12
        etmcsUnknown = 13
    End Enum
End Class
