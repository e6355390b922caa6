' Keeps a keyed collection of live telephone calls, each wrapped in clsActiveCall, and turns call
' notifications from the phone layer into events for the user interface. Add creates an entry
' under a generated "A_" key, ChangeStatus merges later updates into the entry whose phone key
' matches, and the two Remove methods drop entries and raise CallRemove. Number searches are
' queued on the thread pool through myApp.oDatabase.SearchProcedure, and ChangeName and
' ChangeProtocolKey write results back by active-list key. A form timer, switched on by Add and
' off when the collection empties, recomputes durations every 250 ms.
Imports SolsaNor
<System.Runtime.InteropServices.ComVisible(False)> _
	Friend Class clsActiveCalls
		Private Const gcMod As String = "clsActiveCalls"
	''' <summary>
	''' Entries are keyed by sActiveListKey, so any lookup by phone id has to scan the whole
	''' collection.
	''' </summary>
	Private colCalls As New Collection
		
		
		Friend Event CallAdd(ByVal oCall As clsActiveCall)
		''' <summary>
		''' When no entry matched the phone id, the two list keys are passed as empty strings.
		''' </summary>
		Friend Event CallRemove(ByVal sPhoneId As String, ByVal sActiveListKey As String, ByVal sProtocolListKey As String)
		Friend Event CallChangeStatus(ByVal oCall As clsActiveCall)
		Friend Event DurationChange(ByVal oCall As clsActiveCall)
		Friend Event NameChange(ByVal oCall As clsActiveCall)
		
		''' <summary>
		''' Filled per call and handed by value to the thread-pool search; bFlag mirrors the call's
		''' bSearchAction.
		''' </summary>
		Friend Structure sSearchParams
			Friend sActiveListKey As String
			Friend sPhoneNum As String
			Friend bFlag As Boolean
			Friend bOutgoing As Boolean
			Friend bManual As Boolean
		End Structure
		
		Friend Sub New()
			MyBase.New()
			Try
				' The 250 ms interval matches the 0.25 second seed used in CalculateDuration; the
				' timer stays off until the first Add.
				timDurationChange.Interval = 250
				timDurationChange.Enabled = False
			Catch ex As Exception
				ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
			End Try
		End Sub
		
		Friend Sub Add(ByVal sctCall As clsPhoneFunctions.sCall)
			Dim sctSearchParams As sSearchParams
			Dim sActiveListKey As String
			Dim oCall As New clsActiveCall
			
			Try
				
				' The direction is decided by bOutbound alone, so a call with neither flag set
				' gets incoming prefix handling.
				If sctCall.bOutbound Then
					DoPrefixOutgoing(sctCall.sCalledPhoneNum)
				Else
					DoPrefixIncoming(sctCall.sCallerPhoneNum)
				End If
				
				' A ShowIncomingFlag of "0" returns before anything is stored, so that inbound
				' call never enters colCalls and later status updates for its id find nothing.
				' Values other than "0" and "1" add the call but leave the window alone.
				If sctCall.bInbound Then
					Dim sShowIncomingFlag As String
					sShowIncomingFlag = myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_ShowIncomingFlag", "1")
					If sShowIncomingFlag = "0" Then Exit Sub
					If sShowIncomingFlag = "1" Then
						Dim sWindowToTopFlag As String
						sWindowToTopFlag = myApp.oConfiguration.GetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_WindowToTopFlag", "1")
						If sWindowToTopFlag = "1" Then
							myApp.mainForm.WindowState = FormWindowState.Normal
							myApp.mainForm.Focus()
						End If
					End If
				End If
				
				timDurationChange.Enabled = True
				
				' A GetActiveListKey of 7 gives "A_7"; Collection.Add throws on a duplicate key,
				' which the handler catches, and the call is then not stored.
				sActiveListKey = "A_" & CStr(GetActiveListKey)
				
				oCall.sActiveListKey = sActiveListKey
				sctSearchParams.sActiveListKey = oCall.sActiveListKey
				
				oCall.sPhoneKey = sctCall.sId
				oCall.sctCall = sctCall
				' Inbound calls always search on the normalised caller number. Outbound calls
				' normalise the caller number only from Dialtone upward, and fill the search only
				' above Dialtone or at Offering; bManual is true when the call did not come from
				' this program's own MakeCall.
				If oCall.sctCall.bInbound Then
					oCall.sctCall.sCallerPhoneNum = GetPhoneNumFromTapiString(oCall.sctCall.sCallerPhoneNum)
					sctSearchParams.sPhoneNum = oCall.sctCall.sCallerPhoneNum
				Else
					
					oCall.sctCall.bIsMyMakeCall = sctCall.bIsMyMakeCall
					
					' These comparisons rely on the numeric ordering of etmCallState.
					If oCall.sctCall.nStatus >= TMCall.etmCallState.etmcsDialtone Then
						oCall.sctCall.sCallerPhoneNum = GetPhoneNumFromTapiString(oCall.sctCall.sCallerPhoneNum)
					End If
					If oCall.sctCall.nStatus > TMCall.etmCallState.etmcsDialtone Or oCall.sctCall.nStatus = TMCall.etmCallState.etmcsOffering Then
						sctSearchParams.sPhoneNum = oCall.sctCall.sCalledPhoneNum
						sctSearchParams.bOutgoing = True
						sctSearchParams.bManual = Not oCall.sctCall.bIsMyMakeCall
					End If
				End If
				
				' Once the call reaches an active state, CalculateDuration resets this begin time
				' on its first tick, so the shown duration counts from connection.
				oCall.sctCall.dtBegin = Now
				
				colCalls.Add(oCall, sActiveListKey)
				
				' This uses >= while the search condition above uses >, so a call exactly at
				' Dialtone gets CallAdd with an empty number and no search. Calls below Dialtone
				' stay silent until ChangeStatus raises CallAdd for them.
				If oCall.sctCall.nStatus >= TMCall.etmCallState.etmcsDialtone Or oCall.sctCall.nStatus = TMCall.etmCallState.etmcsOffering Then
					RaiseEvent CallAdd(oCall)
					If sctSearchParams.sPhoneNum <> "" Then
						' The structure is boxed as the work item state, and the search runs off
						' the UI thread with bFlag left False.
						System.Threading.ThreadPool.QueueUserWorkItem(AddressOf myApp.oDatabase.SearchProcedure, sctSearchParams)
					End If
				End If
				
			Catch ex As Exception
				ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
			End Try
			
		End Sub
		
		''' <summary>
		''' Only the first entry with this phone key is removed. CallRemove is raised even if none
		''' matched, with empty list keys.
		''' </summary>
		Friend Sub RemoveByPhoneId(ByVal sId As String)
			Dim oCall As clsActiveCall
			Dim sActiveListKey As String = ""
			Dim sProtocolListKey As String = ""
			
			Try
				
				For Each oCall In colCalls
					If sId = oCall.sPhoneKey Then
						sActiveListKey = oCall.sActiveListKey
						sProtocolListKey = CStr(oCall.sProtocolListKey)
						Exit For
					End If
				Next
				
				' Removal happens after the loop so the collection is not changed while it is
				' being enumerated.
				If sActiveListKey <> "" Then colCalls.Remove(sActiveListKey)
				
				RaiseEvent CallRemove(sId, sActiveListKey, sProtocolListKey)
				
				If colCalls.Count < 1 Then
					timDurationChange.Enabled = False
				End If
				
			Catch ex As Exception
				ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
			End Try
			
		End Sub
		
		''' <summary>
		''' Unlike RemoveByPhoneId, CallRemove is raised only when the key exists.
		''' </summary>
		Friend Sub RemoveByActiveListKey(ByVal sActiveListKey As String)
			Dim sPhoneId As String = ""
			Dim sProtocolListKey As String = ""
			Dim oCall As clsActiveCall
			
			Try
				
				If colCalls.Contains(sActiveListKey) Then
					oCall = colCalls.Item(sActiveListKey)
					sPhoneId = oCall.sPhoneKey
					sProtocolListKey = CStr(oCall.sProtocolListKey)
					
					colCalls.Remove(sActiveListKey)
					RaiseEvent CallRemove(sPhoneId, sActiveListKey, sProtocolListKey)
					If colCalls.Count < 1 Then
						timDurationChange.Enabled = False
					End If
				End If
				
			Catch ex As Exception
				ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
			End Try
			
		End Sub
		
		''' <summary>
		''' Only the first entry with a matching phone key is updated; an unknown id is ignored.
		''' Call_Update fills sctSearchParams by reference before it is passed on.
		''' </summary>
		Friend Sub ChangeStatus(ByVal sctCall As clsPhoneFunctions.sCall)
			Dim sctSearchParams As sSearchParams
			Dim oCall As clsActiveCall = Nothing
			
			Try
				
				If sctCall.bOutbound Then
					DoPrefixOutgoing(sctCall.sCalledPhoneNum)
				Else
					DoPrefixIncoming(sctCall.sCallerPhoneNum)
				End If
				
				For Each oCall In colCalls
					If sctCall.sId = oCall.sPhoneKey Then
						Call_Update(oCall, sctSearchParams, sctCall)
						UpdatedCall_ToProtocol(oCall, sctSearchParams)
						Exit For
					End If
				Next oCall
				
			Catch ex As Exception
				ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
			End Try
			
		End Sub
		
		''' <summary>
		''' Merges a fresh call snapshot into the stored entry and builds the search parameters for
		''' it.
		''' </summary>
		Private Sub Call_Update(ByVal _oCall As clsActiveCall, ByRef _sctSearchParams As sSearchParams, ByVal _sctCall As clsPhoneFunctions.sCall)
			
			Try
				
				_sctSearchParams.sActiveListKey = _oCall.sActiveListKey
				
				If _sctCall.bOutbound Then
					' For outbound calls, a called number already set by this program's own
					' MakeCall is kept; otherwise the new value replaces it.
					If _oCall.sctCall.sCalledPhoneNum = "" Or _oCall.sctCall.bIsMyMakeCall = False Then
						_oCall.sctCall.sCalledPhoneNum = _sctCall.sCalledPhoneNum
					End If
				Else
					_oCall.sctCall.sCalledPhoneNum = _sctCall.sCalledPhoneNum
				End If
				' On Disconnected the caller number is not overwritten, so the last known number
				' stays on the entry.
				If _sctCall.nStatus <> TMCall.etmCallState.etmcsDisconnected Then
					_oCall.sctCall.sCallerPhoneNum = _sctCall.sCallerPhoneNum
				End If
				
				_oCall.sctCall.bInbound = _sctCall.bInbound
				_oCall.sctCall.bOutbound = _sctCall.bOutbound
				
				If _oCall.sctCall.bInbound Then
					_oCall.sctCall.sCallerPhoneNum = GetPhoneNumFromTapiString(_oCall.sctCall.sCallerPhoneNum)
					_sctSearchParams.sPhoneNum = _oCall.sctCall.sCallerPhoneNum
				Else
					' This tests the stored status from before this update, because the new
					' nStatus is copied only further down.
					If _oCall.sctCall.nStatus > TMCall.etmCallState.etmcsDialtone Or _oCall.sctCall.nStatus = TMCall.etmCallState.etmcsOffering Then
						_sctSearchParams.sPhoneNum = _oCall.sctCall.sCalledPhoneNum
						_sctSearchParams.bOutgoing = True
						_sctSearchParams.bManual = Not _oCall.sctCall.bIsMyMakeCall
					End If
				End If
				
				' bSearchAction becomes True in ChangeName once a name has been found, and here it
				' suppresses repeat searches.
				_sctSearchParams.bFlag = _oCall.bSearchAction
				
				_oCall.sctCall.nStatus = _sctCall.nStatus
				_oCall.sctCall.bCanConference = _sctCall.bCanConference
				_oCall.sctCall.bCanHold = _sctCall.bCanHold
				_oCall.sctCall.bCanTransfer = _sctCall.bCanTransfer
				
			Catch ex As Exception
				ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
			End Try
			
		End Sub
		
		''' <summary>
		''' A protocol key means the UI already lists the call, so only its status changes; without
		''' one, any call that is not disconnected is announced now with CallAdd. In both cases a
		''' search is queued only for a known number with no name found yet.
		''' </summary>
		Private Sub UpdatedCall_ToProtocol(ByVal oCall As clsActiveCall, ByVal sctSearchParams As sSearchParams)
			
			Try
				
				If oCall.sProtocolListKey <> "" Then
					'-- added check sctsearchparams.bFlag on 2011-05-04, to do protocol entry only with manual search --'
					RaiseEvent CallChangeStatus(oCall)
					If sctSearchParams.sPhoneNum <> "" And Not sctSearchParams.bFlag Then
						System.Threading.ThreadPool.QueueUserWorkItem(AddressOf myApp.oDatabase.SearchProcedure, sctSearchParams)
					End If
				ElseIf oCall.sctCall.nStatus <> TMCall.etmCallState.etmcsDisconnected Then
					'-- added check sctsearchparams.bFlag on 2011-05-04, to do protocol entry only with manual search --'
					RaiseEvent CallAdd(oCall)
					If sctSearchParams.sPhoneNum <> "" And Not sctSearchParams.bFlag Then
						System.Threading.ThreadPool.QueueUserWorkItem(AddressOf myApp.oDatabase.SearchProcedure, sctSearchParams)
					End If
				End If
				
			Catch ex As Exception
				ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
			End Try
			
		End Sub
		
		''' <summary>
		''' Receives a search result for one entry. bSearchAction and NameChange happen only after
		''' ChangeProtocolKey has given the entry a protocol key, and only for a non-empty name.
		''' </summary>
		Friend Sub ChangeName(ByVal sAciveListKey As String, ByVal sName As String)
			Dim oCall As clsActiveCall
			
			Try
				If sAciveListKey <> "" Then
					If colCalls.Contains(sAciveListKey) Then
						oCall = colCalls.Item(sAciveListKey)
						oCall.sFindName = sName
						If oCall.sProtocolListKey <> "" Then
							If sName <> "" Then oCall.bSearchAction = True
							If CStr(oCall.sFindName) <> "" Then
								RaiseEvent NameChange(oCall)
							End If
						End If
					End If
				End If
			Catch ex As Exception
				ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
			End Try
		End Sub
		
		''' <summary>
		''' Stores the key the UI assigns after CallAdd; ChangeName and UpdatedCall_ToProtocol
		''' branch on whether it is set.
		''' </summary>
		Friend Sub ChangeProtocolKey(ByVal sAciveListKey As String, ByVal sProtocolListKey As String)
			Dim oCall As clsActiveCall
			
			Try
				If sAciveListKey <> "" Then
					If colCalls.Contains(sAciveListKey) Then
						oCall = colCalls.Item(sAciveListKey)
						oCall.sProtocolListKey = sProtocolListKey
					End If
				End If
			Catch ex As Exception
				ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
			End Try
		End Sub
		
		Friend Function GetStatusByPhoneKey(ByVal sPhoneKey As String) As TMCall.etmCallState
			' Returns -1 for an empty key or when no entry matches.
			Dim nStatus As TMCall.etmCallState = -1
			Dim oCall As clsActiveCall

			Try
				If sPhoneKey <> "" Then
					For Each oCall In colCalls
						If oCall.sPhoneKey = sPhoneKey Then
							nStatus = oCall.sctCall.nStatus
							Exit For
						End If
					Next
				End If
			Catch ex As Exception
				ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
			End Try

			GetStatusByPhoneKey = nStatus
		End Function
		
		Friend Function IsHoldPossibleByPhoneKey(ByVal sPhoneKey As String) As Boolean
			Dim oCall As clsActiveCall
			Dim bPossible As Boolean = False
			
			Try
				
				If sPhoneKey <> "" Then
					For Each oCall In colCalls
						If oCall.sPhoneKey = sPhoneKey Then
							bPossible = oCall.sctCall.bCanHold
							Exit For
						End If
					Next
				End If
				
			Catch ex As Exception
				ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
			End Try
			
			IsHoldPossibleByPhoneKey = bPossible
			
		End Function
		
		Friend Function IsForwardPossibleByPhoneKey(ByVal sPhoneKey As String) As Boolean
			Dim oCall As clsActiveCall
			Dim bPossible As Boolean = False
			
			Try
				
				If sPhoneKey <> "" Then
					For Each oCall In colCalls
						If oCall.sPhoneKey = sPhoneKey Then
							bPossible = oCall.sctCall.bCanTransfer
							Exit For
						End If
					Next
				End If
				
			Catch ex As Exception
				ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
			End Try
			
			IsForwardPossibleByPhoneKey = bPossible
			
		End Function
		
		Friend Function IsConferencePossibleByPhoneKey(ByVal sPhoneKey As String) As Boolean
			Dim oCall As clsActiveCall
			Dim bPossible As Boolean = False
			
			Try
				
				If sPhoneKey <> "" Then
					For Each oCall In colCalls
						If oCall.sPhoneKey = sPhoneKey Then
							bPossible = oCall.sctCall.bCanConference
							Exit For
						End If
					Next
				End If
				' Whatever the flag of this call, conference needs at least two entries in the
				' collection, whatever their states.
				If colCalls.Count <= 1 Then bPossible = False
				
			Catch ex As Exception
				ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
			End Try
			
			IsConferencePossibleByPhoneKey = bPossible
		End Function
		
		''' <summary>
		''' Gives the same answer as IsConferencePossible.
		''' </summary>
		Friend Function IsTransferPossible() As Boolean
			Dim bPossible As Boolean = False
			
			Try
				If IsConferencePossible() Then
					bPossible = True
				End If
			Catch ex As Exception
				ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
			End Try
			
			IsTransferPossible = bPossible
		End Function
		
		Friend Function IsConferencePossible() As Boolean
			Dim oCall As clsActiveCall
			Dim bPossible As Boolean = False
			Dim lNumCalls As Long
			
			Try
				lNumCalls = 0
				For Each oCall In colCalls
					' One connected call plus one held call counts 2, which is enough; a single
					' call in either state is not.
					If oCall.sctCall.nStatus = TMCall.etmCallState.etmcsConnected Or oCall.sctCall.nStatus = TMCall.etmCallState.etmcsOnHold Then
						lNumCalls = lNumCalls + 1
					End If
				Next
				
				If lNumCalls > 1 Then bPossible = True
				
			Catch ex As Exception
				ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
			End Try
			
			IsConferencePossible = bPossible
			
		End Function
		
		Friend Function GetNumConnected() As Integer
			Dim oCall As clsActiveCall
			' Counted as Long and narrowed to Integer on return.
			Dim lNum As Long

			Try
				For Each oCall In colCalls
					If oCall.sctCall.nStatus = TMCall.etmCallState.etmcsConnected Then
						lNum = lNum + 1
					End If
				Next oCall
			Catch ex As Exception
				ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
			End Try

			GetNumConnected = lNum
		End Function
		
		Friend Function GetNumHolded() As Integer
			Dim oCall As clsActiveCall
			Dim lNum As Long

			Try
				For Each oCall In colCalls
					If oCall.sctCall.nStatus = TMCall.etmCallState.etmcsOnHold Then
						lNum = lNum + 1
					End If
				Next oCall
			Catch ex As Exception
				ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
			End Try

			GetNumHolded = lNum
		End Function
		
		Friend Function IsConnectedCall() As Boolean
			Try
				' Each getter scans the collection on its own, so this walks it twice.
				If GetNumConnected() > 0 Or GetNumHolded() > 0 Then
					IsConnectedCall = True
				Else
					IsConnectedCall = False
				End If
			Catch ex As Exception
				ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
				IsConnectedCall = False
			End Try
		End Function
		
		''' <summary>
		''' On the first tick in an active state the duration is still zero, so the begin time is
		''' reset to now and the duration is set to 0.25 s; later ticks compute now minus begin, so
		''' a tick 0.5 s after that reset gives 0.5 s. DurationChange is raised for every entry,
		''' including inactive ones, and errors are swallowed without logging.
		''' </summary>
		Private Sub CalculateDuration()
			Dim oCall As clsActiveCall
			
			Try
				For Each oCall In colCalls
					If oCall.sctCall.nStatus = TMCall.etmCallState.etmcsConnected Or oCall.sctCall.nStatus = TMCall.etmCallState.etmcsConferenced Or oCall.sctCall.nStatus = TMCall.etmCallState.etmcsOnHold Then
						If oCall.dtDuration = TimeSpan.Zero Then
							oCall.sctCall.dtBegin = Now
							oCall.dtDuration = TimeSpan.FromSeconds(0.25)
						Else
							oCall.dtDuration = Now - oCall.sctCall.dtBegin
						End If
					End If
					RaiseEvent DurationChange(oCall)
				Next
			Catch ex As Exception
			End Try
		End Sub
		
		''' <summary>
		''' A Windows Forms timer ticks on the UI message loop, so the events from CalculateDuration
		''' are raised on that thread.
		''' </summary>
		Private WithEvents timDurationChange As New System.Windows.Forms.Timer
		Private Sub timDurationChange_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timDurationChange.Tick
			Try
				CalculateDuration()
			Catch ex As Exception
			End Try
		End Sub
		
	End Class
