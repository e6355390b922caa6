' Wraps one TAPI line for the phone engine. Capabilities, key, name and number are read through
' from the assigned TAPILine, while the calls belonging to the line are kept in its own TMCalls
' collection. TAPILine must be assigned before almost any other member is used, because those
' members read it without checks. LineOpen and LineClose keep a reference count in mnOpen, so
' several users can open the same line and only the last close releases it. CallMake, CallPickup
' and GenerateDigits route dial, transfer, hold and digit requests to the matching TAPI call, and
' CallAdd and CallRemove maintain the collection and raise events for listeners.
Imports VB = Microsoft.VisualBasic
Imports SolsaNor
Imports System.Runtime.InteropServices
Imports System.Text.StringBuilder
Imports System.Environment
Imports Microsoft.Win32
<ComVisible(False), ProgId("TMLine_NET.TMLine")> Friend Class TMLine

    Private Const mcModuleName As String = "TMLine"

    Private mTAPILine As TAPILine
    Private mTMCalls As TMCalls
    ''' <summary>
    ''' Open reference count. Each successful LineOpen raises it and each LineClose lowers it;
    ''' IsOpen is True while it is nonzero.
    ''' </summary>
    Private mnOpen As Integer

    Friend Enum eTMLineType
        etmltTAPI = 1
    End Enum

    ''' <summary>
    ''' Conference, transfer and hold availability come from the provider of the assigned TAPI line,
    ''' not from state kept here.
    ''' </summary>
    Friend ReadOnly Property EnableConference() As Boolean
        Get
            EnableConference = mTAPILine.Provider.get_EnableConference()

        End Get
    End Property

    Friend ReadOnly Property EnableTransfer() As Boolean
        Get
            EnableTransfer = mTAPILine.Provider.get_EnableTransfer()

        End Get
    End Property

    Friend ReadOnly Property EnableHold() As Boolean
        Get
            EnableHold = mTAPILine.Provider.get_EnableHold()

        End Get
    End Property

    ' add a call
    Friend Event CallAdded(ByRef TMCall As TMCall)

    ' remove a call
    Friend Event CallRemoved(ByRef TMCall As TMCall)

    ' line closed
    Friend Event LineClosed()

    ' line opened
    Friend Event LineOpened()

    Friend ReadOnly Property Calls() As TMCalls
        Get
            Calls = mTMCalls

        End Get
    End Property

    Friend ReadOnly Property IsOpen() As Boolean
        Get
            IsOpen = (mnOpen <> 0)

        End Get
    End Property

    Friend ReadOnly Property Key() As String
        Get
            Key = mTAPILine.Key
        End Get
    End Property

    Friend ReadOnly Property LineName() As String
        Get
            LineName = mTAPILine.LineName

        End Get
    End Property

    Friend ReadOnly Property LineType() As eTMLineType
        Get
            LineType = eTMLineType.etmltTAPI
        End Get
    End Property

    ''' <summary>
    ''' Must be assigned before use. New leaves it unset, and the other members read through it.
    ''' </summary>
    Friend Property TAPILine() As TAPILine
        Get
            TAPILine = mTAPILine
        End Get
        Set(ByVal Value As TAPILine)
            mTAPILine = Value
        End Set
    End Property

    Friend ReadOnly Property TelephoneNumber() As String
        Get
            TelephoneNumber = mTAPILine.get_TelephoneNumber()
        End Get
    End Property

    ''' <summary>
    ''' The call is added before the event is raised, so CallAdded handlers already find it in
    ''' Calls.
    ''' </summary>
    Friend Sub CallAdd(ByRef TMCall As TMCall)

        mTMCalls.Add(TMCall)
        RaiseEvent CallAdded(TMCall)

    End Sub

    ''' <summary>
    ''' Returns the engine-wide TMCall for the first TAPI call on this line that is in the connected
    ''' state, looked up by that call's key. If no call is connected, the loop ends without a Return
    ''' and the result is Nothing.
    ''' </summary>
    Friend Function GetConnectedCall() As TMCall

        Dim TAPICall As TAPICall
        For Each TAPICall In mTAPILine.Calls
            If TAPICall.CallState = eTAPILineCallStates.TAPILINECALLSTATE_CONNECTED Then Return gEngine.TMCalls(TAPICall.Key)
        Next
    End Function

    Friend Function GenerateDigits(ByVal Digits As String) As Boolean

        Dim TMCall As TMCall

        ' Digits can only be sent on a connected call; without one the result stays False.
        TMCall = GetConnectedCall()
        If Not TMCall Is Nothing Then
            GenerateDigits = TMCall.CallGenerateDigits(Digits)
        End If

    End Function

    ''' <summary>
    ''' Reuses an existing call where it can: a call with dial tone is dialed on, and a connected
    ''' call is first offered a transfer to Address. Only if neither succeeds is a new call made,
    ''' after the connected call is put on hold. Returns True on the first success. Any runtime
    ''' error shows an OK-only message and returns False.
    ''' </summary>
    Friend Function CallMake(ByRef Address As String, Optional ByRef LocalCall As Boolean = False) As Boolean

        On Error GoTo CallMake_E

        Dim TAPICall As TAPICall
        Dim TAPICallHold As TAPICall
        Dim vntAddress As Object, fSecs As Single

        vntAddress = Address
        For Each TAPICall In mTAPILine.Calls
            If TAPICall.CallState = eTAPILineCallStates.TAPILINECALLSTATE_DIALTONE Then
                If TAPICall.LineDial(Address) Then
                    CallMake = True
                    Exit Function
                End If

            ElseIf TAPICall.CallState = eTAPILineCallStates.TAPILINECALLSTATE_CONNECTED Then
                If TAPICall.LineStartTransfer(Address) Then
                    CallMake = True
                    Exit Function
                Else
                    ' The last connected call whose transfer failed is remembered, so it can be
                    ' held before the new call is placed.
                    TAPICallHold = TAPICall
                End If
            End If
        Next

        ' put the active call on hold
        If Not TAPICallHold Is Nothing Then
            TAPICallHold.LineHold(True)
        End If

        ' wait before trying to make the call
        If gHoldMakeCallDelay > 0 Then
            ' The delay is kept in milliseconds; for example, 1500 becomes a wait of 1.5 seconds.
            fSecs = gHoldMakeCallDelay / 1000
            Wait(fSecs, gHoldMakeCallDelayNoDoEvents)
        End If

        ' A failed make-call returns False without raising an error.
        If mTAPILine.LineMakeCall(vntAddress,, LocalCall) = False Then
            Exit Function
        End If

        CallMake = True

        Exit Function

CallMake_E:
        RuntimeError(Err(), "CallMake", 1)
    End Function

    Friend Function CallPickup(ByRef Address As String) As Boolean
        Dim vntAddress As Object

        vntAddress = Address
        CallPickup = mTAPILine.LinePickUp(vntAddress)

    End Function

    Friend Sub CallRemove(ByRef TMCall As TMCall)

        ' remueve la llamada del grupo (line)
        mTMCalls.Remove(TMCall)
        ' informa que se desconectó la llamada(Liberar TMCall)
        RaiseEvent CallRemoved(TMCall)

    End Sub

    ''' <summary>
    ''' Reference-counted close. After two opens, the first close only lowers the count and returns
    ''' True, and the second close actually closes the TAPI line.
    ''' </summary>
    Friend Function LineClose() As Boolean

        mnOpen -= 1

        If mnOpen <> 0 Then
            LineClose = True
            Exit Function
        End If

        ' close this line
        If gEngine.LocalTAPI Then
            ' LineClosed is raised only when the TAPI close succeeds; otherwise the result stays
            ' False although the count is already zero.
            If mTAPILine.LineClose = True Then
                RaiseEvent LineClosed()
                LineClose = True
            End If
        Else
            ' for RAS, no strict opening-closing mechanics
            ' is used. This procedure is called by TMclsRAS
            ' when a call is cleared.
            LineClose = True
        End If

    End Function

    Friend Function LineConfigDialog(Optional ByRef hwndOwner As Integer = 0)

        LineConfigDialog = mTAPILine.LineConfigDialog(hwndOwner)

    End Function

    Friend Function LineOpen() As Boolean

        Dim bLineOpened As Boolean
        Dim nMediaModes As Integer

        ' An already open handle counts as a successful open but raises no LineOpened event.
        If mTAPILine.hLine <> 0 Then
            bLineOpened = True
        ElseIf gEngine.LocalTAPI Then
            ' Tries owner plus monitor privileges first, then owner only, and finally owner with
            ' media modes taken from the registry.
            bLineOpened = mTAPILine.lineOpen(eTAPILineCallPrivilege.TAPILINECALLPRIVILEGE_OWNER Or eTAPILineCallPrivilege.TAPILINECALLPRIVILEGE_MONITOR, eTAPILineMediaMode.TAPIMEDIAMODE_INTERACTIVEVOICE)
            If bLineOpened Then
                RaiseEvent LineOpened()
            Else
                bLineOpened = mTAPILine.lineOpen(eTAPILineCallPrivilege.TAPILINECALLPRIVILEGE_OWNER, eTAPILineMediaMode.TAPIMEDIAMODE_INTERACTIVEVOICE)

                If bLineOpened Then
                    RaiseEvent LineOpened()
                Else
                    ' Reads UseMediaModes under the current user's TSP key. Its default of 0 means
                    ' the third attempt is skipped.
                    nMediaModes = VB.Val(GetRegValue(Registry.CurrentUser, gRegKey & "\TSP", "UseMediaModes", "0"))
                    If nMediaModes Then
                        bLineOpened = mTAPILine.lineOpen(eTAPILineCallPrivilege.TAPILINECALLPRIVILEGE_OWNER, nMediaModes)
                    End If

                    If bLineOpened Then RaiseEvent LineOpened()

                End If
            End If
        End If

        ' Without local TAPI and without an existing handle, nothing is opened and the result
        ' stays False.
        If bLineOpened Then
            mnOpen = mnOpen + 1
            LineOpen = True
        End If

    End Function

    Private Sub Class_Initialize_Renamed()

        mTMCalls = New TMCalls

    End Sub

    ''' <summary>
    ''' Creates the call collection, so Calls is usable right after construction.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()

        mTMCalls = Nothing

    End Sub
End Class
