' Wraps a SolsaNor TAPI object and mirrors its lines and calls as TMLine and TMCall objects held
' in the TMLines and TMCalls collections, re-raising TAPI events as the engine's own events. Init
' must run first: it builds the collections and either creates and initialises a private TAPI
' instance or adopts one passed in, then wraps each TAPI line once. From then on the handlers for
' mTAPI keep both collections in step as calls appear and vanish, refresh tracked calls on state
' and info changes, and may auto-answer or auto-drop calls. Uninit shuts down only a TAPI instance
' the engine created itself and releases all three references.
Imports SolsaNor.TAPIConstants
Imports SolsaNor.eTAPIErrors
Imports SolsaNor.eTAPILineCallStates
Imports SolsaNor.eTAPILineCallInfoState
Imports SolsaNor.eTAPILineCallFeatures
Imports SolsaNor.eTAPILineCallPrivilege
Imports SolsaNor.eTAPILineRequestMode

<System.Runtime.InteropServices.ComVisible(False)>
Friend Class TMclsEngine

	Const mbDebugPrint As Boolean = False
	Const mcModuleName As String = "clsEngine"

	''' <summary>
	''' True only when Init created the TAPI object, so Uninit knows whether it owns its shutdown.
	''' </summary>
	Private mbLocalTAPI As Boolean
	Private WithEvents mTAPI As SolsaNor.TAPI
	Private mTMCalls As TMCalls
	Private mTMLines As TMLines

	Friend Event CallAdded(ByRef TMCall As TMCall)
	Friend Event CallChanged(ByRef TMCall As TMCall)
	Friend Event CallRedirected(ByRef TMCall As TMCall)
	Friend Event CallRemoved(ByRef TMCall As TMCall)
	Friend Event LineClosed(ByRef TAPILine As TMLine)
	Friend Event DebugLog(ByRef LogEvent As String)
	Friend Event FunctionFailed(ByRef FunctionCall As String)
	Friend Event RequestMakeCall(ByRef Number As String)
	Friend Event RequestDropCall(ByRef Number As String, ByRef hwndRequestingApp As Integer, ByRef wRequestID As Integer)
	Friend Event LineDevSpecific(hDevice As Integer, dwInstance As Integer, dwParam1 As Integer, dwParam2 As Integer, dwParam3 As Integer)

	Friend Sub Init(Optional ByRef TAPI As SolsaNor.TAPI = Nothing)

		mTMCalls = New TMCalls
		mTMLines = New TMLines

		' A caller-supplied TAPI is assumed to be initialised already and is not initialised again
		' here.
		If TAPI Is Nothing Then
			mbLocalTAPI = True
			mTAPI = New SolsaNor.TAPIClass
			Call mTAPI.Init()

		Else
			mbLocalTAPI = False
			mTAPI = TAPI

		End If

		Dim TMLine As TMLine, TAPILine As SolsaNor.TAPILine
		For Each TAPILine In mTAPI.Lines

			TMLine = New TMLine
			TMLine.TAPILine = TAPILine
			Call TMLines.Add(TMLine)

		Next TAPILine

	End Sub

	Friend ReadOnly Property LocalTAPI() As Boolean
		Get
			LocalTAPI = mbLocalTAPI
		End Get
	End Property

	Friend ReadOnly Property TAPI() As SolsaNor.TAPI
		Get
			TAPI = mTAPI
		End Get
	End Property

	Friend ReadOnly Property TMCalls() As TMCalls
		Get
			TMCalls = mTMCalls
		End Get
	End Property

	Friend ReadOnly Property TMLines() As TMLines
		Get
			TMLines = mTMLines
		End Get
	End Property

	''' <summary>
	''' Lets other classes raise CallChanged and CallRedirected through the engine, since a class's
	''' events can only be raised from inside it.
	''' </summary>
	Friend Sub RaiseCallChanged(ByRef TMCall As TMCall)

		RaiseEvent CallChanged(TMCall)

	End Sub

	Friend Sub RaiseCallRedirected(ByRef TMCall As TMCall)

		RaiseEvent CallRedirected(TMCall)

	End Sub

	''' <summary>
	''' Reference-counts registrations per request mode so the underlying TAPI registration changes
	''' only when a counter leaves or reaches zero. The product of old and new count is zero exactly
	''' in that case: count 1 plus enable gives 2, and 1*2=2 returns True without calling TAPI,
	''' while count 1 plus disable gives 0, and 1*0=0 forwards the disable. The counter moves only
	''' on success, and any mode other than the two cases returns False without a call.
	''' </summary>
	Friend Function RegisterRequestRecipient(Optional ByRef dwRequestMode As SolsaNor.eTAPILineRequestMode = TAPI_REQUESTMODE_MAKECALL, Optional ByRef bEnable As Boolean = True) As Boolean

		Static lMakeCallRequestCounter As Integer
		Static lDropCallRequestCounter As Integer

		Dim lInc As Integer
		lInc = CInt(IIf(bEnable = True, 1, -1))

		Dim lNewCounter As Integer

		Select Case dwRequestMode

			Case TAPI_REQUESTMODE_MAKECALL
				lNewCounter = lMakeCallRequestCounter + lInc
				If lMakeCallRequestCounter * lNewCounter <> 0 Then
					RegisterRequestRecipient = True
				Else
					RegisterRequestRecipient = mTAPI.RegisterRequestRecipient(dwRequestMode, bEnable)
				End If
				If RegisterRequestRecipient = True Then
					lMakeCallRequestCounter = lNewCounter
				End If

			Case TAPI_REQUESTMODE_DROPCALL
				lNewCounter = lDropCallRequestCounter + lInc
				If lDropCallRequestCounter * lNewCounter <> 0 Then
					RegisterRequestRecipient = True
				Else
					RegisterRequestRecipient = mTAPI.RegisterRequestRecipient(dwRequestMode, bEnable)
				End If
				If RegisterRequestRecipient = True Then
					lDropCallRequestCounter = lNewCounter
				End If

		End Select

	End Function

	Friend Sub Uninit()

		If mbLocalTAPI Then
			Call mTAPI.UnInit()
		End If

		mTMCalls = Nothing
		mTMLines = Nothing
		mTAPI = Nothing

	End Sub

	''' <summary>
	''' Line lookup comes first, so calls on lines the engine does not know are ignored; conference
	''' calls and calls already disconnected or idle are only logged, and calls on lines that are
	''' not open are dropped silently.
	''' </summary>
	Private Sub mTAPI_CallAdded(TAPICall As SolsaNor.TAPICall) Handles mTAPI.CallAdded

		Dim TMLine As TMLine = mTMLines.Item(TAPICall.Line.Key)
		If TMLine Is Nothing Then

		ElseIf ((TAPICall.get_Origin() And SolsaNor.eTAPILineCallOrigin.LINECALLORIGIN_CONFERENCE) <> 0) Then
			RaiseEvent DebugLog("Conference Call wird nicht gemeldet")

		ElseIf ((TAPICall.CallState And (LINECALLSTATE_DISCONNECTED Or LINECALLSTATE_IDLE)) <> 0) Then
			RaiseEvent DebugLog("Sterbender Call wird nicht gemeldet, CallState = " & TMmodMain.TAPIText.get_TAPILineCallStates(TAPICall.CallState, ", "))

		ElseIf TMLine.IsOpen Then

			Dim TMCall As TMCall = New TMCall
			TMCall.TAPICall = TAPICall
			' The call is added to both the engine-wide collection and its line before CallAdded
			' fires, so handlers can already find it either way.
			TMCalls.Add(TMCall)
			Call TMLine.CallAdd(TMCall)
			RaiseEvent CallAdded(TMCall)

		End If

	End Sub

	Private Sub mTAPI_CallRemoved(TAPICall As SolsaNor.TAPICall) Handles mTAPI.CallRemoved
		' Any failure, such as a call key or line key that cannot be resolved, jumps to L0 and the
		' removal is skipped without reporting.
		On Error GoTo L0

		Dim TMLine As TMLine = mTMLines.Item(TAPICall.Line.Key)
		Dim TMCall As TMCall = mTMCalls.Item(TAPICall.Key)
		If (TMLine IsNot Nothing) AndAlso (TMCall IsNot Nothing) Then
			TMLine.CallRemove(TMCall)
			mTMCalls.Remove(TMCall)
			RaiseEvent CallRemoved(TMCall)
		End If
L0:
	End Sub

	Private Sub mTAPI_DebugLog(LogEvent As String) Handles mTAPI.DebugLog

		RaiseEvent DebugLog(LogEvent)

	End Sub

	Private Sub mTAPI_ErrorReturn(ErrorCode As SolsaNor.eTAPIErrors, FunctionCall As String) Handles mTAPI.ErrorReturn

		RaiseEvent FunctionFailed(FunctionCall)

	End Sub

	Private Sub mTAPI_LineCallInfo(TAPICall As SolsaNor.TAPICall, CallInfoState As SolsaNor.eTAPILineCallInfoState) Handles mTAPI.LineCallInfo
		' Errors are suppressed so info changes for calls the engine never tracked are ignored.
		On Error Resume Next

		mTMCalls.Item(TAPICall.Key).RequestRefresh()
		On Error GoTo 0

	End Sub

	Private Sub mTAPI_LineCallState(TAPICall As SolsaNor.TAPICall, CallState As SolsaNor.eTAPILineCallStates, CallStateDetail As Integer, CallPrivilege As SolsaNor.eTAPILineCallPrivilege) Handles mTAPI.LineCallState
		On Error Resume Next

		mTMCalls.Item(TAPICall.Key).RequestRefresh()
		' A failed lookup ends the handler, so the automatic answer and drop below act only on
		' tracked calls. The switch reads the call's current CallState, not the CallState
		' parameter.
		If Err.Number Then
			Exit Sub
		End If
		On Error GoTo 0

		Select Case TAPICall.CallState
			Case LINECALLSTATE_DIALTONE
				'Gesprächaufbau eingeleitet

			Case LINECALLSTATE_DISCONNECTED
				' With gAutoDrop set, calls that reach disconnected or busy are dropped at once.
				If gAutoDrop = True Then
					TAPICall.LineDrop()
				End If

			Case LINECALLSTATE_IDLE

			Case LINECALLSTATE_ACCEPTED
				'Gesprächaufbau in Gegenrichtung akzeptiert
				If gAutoAnswer = True Then
					TAPICall.LineAnswer()
				End If

			Case LINECALLSTATE_BUSY
				If gAutoDrop = True Then
					TAPICall.LineDrop()
				End If

			Case LINECALLSTATE_CONNECTED
				'Gegenstelle hat das Gespräch angenommen, aufbau abgeschlossen

			Case LINECALLSTATE_CONFERENCED
				'Conference Call aufgebaut

			Case LINECALLSTATE_OFFERING
				'Eingehender Call (Ereigniss CallAdded wird abgesetzt)
				If gAutoAnswer = True Then
					TAPICall.LineAnswer()
				End If

			Case LINECALLSTATE_ONHOLDPENDCONF
				'Gespräch temporär in Warteschleife an zwei Stellen gelegt

			Case Else

		End Select

	End Sub

	Private Sub mTAPI_LineClosed(TAPILine As SolsaNor.TAPILine) Handles mTAPI.LineClosed

		RaiseEvent LineClosed(mTMLines.Item(TAPILine.Key))

	End Sub

	Private Sub mTAPI_LineDevSpecific(hDevice As Integer, dwInstance As Integer, dwDevSpecific1 As Integer, dwDevSpecific2 As Integer, dwDevSpecific3 As Integer) Handles mTAPI.LineDevSpecific

		RaiseEvent LineDevSpecific(hDevice, dwInstance, dwDevSpecific1, dwDevSpecific2, dwDevSpecific3)

	End Sub

	Private Sub mTAPI_RequestDropCall(Number As String, hwndRequestingApp As Integer, wRequestID As Integer) Handles mTAPI.RequestDropCall

		RaiseEvent RequestDropCall(Number, hwndRequestingApp, wRequestID)

	End Sub

	Private Sub mTAPI_RequestMakeCall(Number As String) Handles mTAPI.RequestMakeCall

		RaiseEvent RequestMakeCall(Number)

	End Sub

	Private Sub mTAPI_TAPICallBackText(Information_Renamed As String) Handles mTAPI.TAPICallBackText

		' Callback text goes through the DebugLog handler with a prefix, so it reaches listeners
		' as an ordinary DebugLog event.
		mTAPI_DebugLog("TAPI Callback: " & Information_Renamed)

	End Sub

End Class
