' Wraps two telephony back ends behind one set of line and call operations: TAPI lines reached
' through the TMTelephony object, and a single provider line served by clsCTIClient. A caller runs
' Init, lists names with GetProviderList, opens one line by name, then makes, answers, drops or
' otherwise handles calls by their key; CloseLine and Uninit tear things down. The open line is
' kept in sctLine. Its nId is either a 1-based index into TM.TMLines or -1 for the provider line,
' and every Line* call operation branches on that id. Call events from both back ends are turned
' into sCall structures and re-raised as CallAdd, CallChanged and CallRemoved. After each state
' change the sSetEnable flags are updated and announced through SetEnable.
Option Explicit On

Imports SolsaNor

''' <summary>
   ''' Managed TAPI Phone client. Supports device and provider (CTI) lines. 
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> Friend Class clsPhoneFunctions
	Private Const gcMod As String = "clsPhoneFunctions"

	''' <summary>
	''' Line id stored in sctLine.nId for the provider line. TAPI lines use 1-based ids and 0 means
	''' no line is open, so -1 clashes with neither.
	''' </summary>
	Private Const NO_TSP_LINE_ID As Long = -1
	''' <summary>
	''' TAPI back end; its CallAdded, CallChanged and CallRemoved events are handled by the TM_
	''' handlers below.
	''' </summary>
	Private WithEvents TM As TMTelephony
	''' <summary>
	''' Provider back end, created in Init and released in Uninit; its call events are handled by
	''' the CTIClient_ handlers below.
	''' </summary>
	Private WithEvents CTIClient As clsCTIClient
	''' <summary>
	''' Number passed as sPhoneNumClip to LineMakeCall. It is non-empty only while LineMakeCall is
	''' inside its dial call, and an outbound call-added event handled in that window gets
	''' bIsMyMakeCall set and its called number replaced by this value.
	''' </summary>
	Private sLastPhoneNumberClip As String

	''' <summary>
	''' Enable flags for the UI controls; each change here is followed by RaiseEvent SetEnable so
	''' listeners can re-read them.
	''' </summary>
	Friend sctSetEnable As sSetEnable
	''' <summary>
	''' The currently open line; reset to nId 0 and empty strings whenever no line is open.
	''' </summary>
	Friend sctLine As sLine
	''' <summary>
	''' Capabilities filled by GetLineInfoById, either for the open line or for any line queried by
	''' name without opening it.
	''' </summary>
	Friend sctLineInfo As sLineInfo
	Friend Event SetEnable()

	#Region "Event Declarations"
	''' <summary>
	''' Raised once per call-added event from either back end, with a structure built for that
	''' event.
	''' </summary>
	Friend Event CallAdd(ByVal sctCall As sCall)
       Friend Event CallChanged(ByVal sctCall As sCall)
	''' <summary>
	''' For TAPI calls only sId is filled, so listeners must match removed calls by sId.
	''' </summary>
	Friend Event CallRemoved(ByVal sctCall As sCall)
	''' <summary>
	''' Back-end-neutral view of one call. For TAPI calls sId carries TMCall.Key, the value the
	''' Line* methods below search for, and the TM handlers always set bInbound and bOutbound as an
	''' opposite pair.
	''' </summary>
	Friend Structure sCall
		Friend sCallerPhoneNum As String
		Friend sCalledPhoneNum As String
		Friend bInbound As Boolean
		Friend bOutbound As Boolean
		Friend dtBegin As Date
		''' <summary>
		''' Uses the TAPI call-state enumeration for both back ends; the CTIClient handlers switch
		''' on this field as well.
		''' </summary>
		Friend nStatus As TMCall.etmCallState
		
		Friend sId As String
		Friend bCanConference As Boolean
		Friend bCanHold As Boolean
		Friend bCanTransfer As Boolean
           ''' <summary>
           ''' True only for outbound call-added events handled while LineMakeCall was dialing with
           ''' a non-empty clip number.
           ''' </summary>
           Friend bIsMyMakeCall As Boolean
	End Structure

	Friend Structure sLine
		Friend sLineName As String
		Friend sPhoneNum As String
		Friend nId As Long
		Friend bOpen As Boolean
	End Structure

	''' <summary>
	''' Same line fields as sLine plus limits. For TAPI lines the limits are read from the line's
	''' TAPI object; the provider line reports one active call and zero for the rest.
	''' </summary>
	Friend Structure sLineInfo
		Friend sLineName As String
		Friend sPhoneNum As String
		Friend nId As Long
		Friend bOpen As Boolean

		Friend nMaxCallNum As Integer
		Friend nMaxHoldNum As Integer
		Friend nMaxConferenceNum As Integer
		Friend nMaxForwardNum As Integer
		Friend nMaxTransferNum As Integer
	End Structure

	''' <summary>
	''' One flag per control that listeners enable or disable when SetEnable is raised.
	''' </summary>
	Friend Structure sSetEnable
		Friend bcmbLineName As Boolean
		Friend btxtLineAddress As Boolean
		Friend bbtnOpenLine As Boolean
		Friend bbtnCloseLine As Boolean
	End Structure

       ''' <summary>
       ''' Gates LogMe, so LogCall output is written only when this is True, even where LogCall is
       ''' called without checking it.
       ''' </summary>
       Friend bLogTapi As Boolean = False

	#End Region

	Friend Sub New()
		RaiseEvent SetEnable()
	End Sub

	''' <summary>
	''' Writes to the TAPI log through modFile only when bLogTapi is set; otherwise the message is
	''' discarded.
	''' </summary>
	Private Sub LogMe(ByVal sMessage As String)
		If (bLogTapi = True) Then
		modFile.WriteTapiLog(sMessage)
		End If
	End Sub

	''' <summary>
	''' Builds one text block of call details, headed by a dashed line, and writes it through LogMe.
	''' Almost every property is read from the underlying TAPI call object after a cast. If any read
	''' or cast throws, the partial text is dropped and only the error message is logged.
	''' </summary>
	Private Sub LogCall(ByRef TMCall As TMCall)
		Dim sLog As String = ""
		Try
			sLog = sLog & "------------------------" & vbNewLine
			sLog = sLog & "hCall: " & CType(TMCall.TAPICall, SolsaNor._TAPICall).hCall.ToString() & vbNewLine
			' An origin that is neither inbound nor outbound adds no origin line.
			If TMCall.Origin = TMCall.etmCallOrigin.etmcoInbound Then
				sLog = sLog & "CallOrigin: Inbound" & vbNewLine
			End If
			If TMCall.Origin = TMCall.etmCallOrigin.etmcoOutbound Then
				sLog = sLog & "CallOrigin: Outbound" & vbNewLine
			End If
			sLog = sLog & "State: " & StatusToString(TMCall.State) & vbNewLine
			sLog = sLog & "Address: " & TMCall.Address & vbNewLine
			sLog = sLog & "Key: " & TMCall.Key & vbNewLine
			sLog = sLog & "AddressID: " & CType(TMCall.TAPICall, SolsaNor._TAPICall).AddressID.ToString() & vbNewLine
			sLog = sLog & "CalledID: " & CType(TMCall.TAPICall, SolsaNor._TAPICall).CalledID.ToString() & vbNewLine
			sLog = sLog & "CalledIDName: " & CType(TMCall.TAPICall, SolsaNor._TAPICall).CalledIDName.ToString() & vbNewLine

			sLog = sLog & "CallerID: " & CType(TMCall.TAPICall, SolsaNor._TAPICall).CallerID.ToString() & vbNewLine
			sLog = sLog & "CallerIDName: " & CType(TMCall.TAPICall, SolsaNor._TAPICall).CallerIDName.ToString() & vbNewLine

			sLog = sLog & "CallID: " & CType(TMCall.TAPICall, SolsaNor._TAPICall).CallID.ToString() & vbNewLine
			sLog = sLog & "CompletionID: " & CType(TMCall.TAPICall, SolsaNor._TAPICall).CompletionID.ToString() & vbNewLine
			sLog = sLog & "ConnectedID: " & CType(TMCall.TAPICall, SolsaNor._TAPICall).get_ConnectedID().ToString() & vbNewLine
			sLog = sLog & "ConnectedIDName: " & CType(TMCall.TAPICall, SolsaNor._TAPICall).ConnectedIDName.ToString() & vbNewLine
			sLog = sLog & "Display: " & CType(TMCall.TAPICall, SolsaNor._TAPICall).Display.ToString() & vbNewLine
			sLog = sLog & "UserUserInfo: " & CType(TMCall.TAPICall, SolsaNor._TAPICall).UserUserInfo.ToString() & vbNewLine

               LogMe(sLog)
		Catch ex As Exception
			sLog = "Error " & ex.Message
               LogMe(sLog)
		End Try
	End Sub

	''' <summary>
	''' Maps a call state to the name used in the log; any state not listed below gives Unknown.
	''' </summary>
	Private Function StatusToString(ByVal eState As TMCall.etmCallState) As String
		Try
			Select Case eState
				Case TMCall.etmCallState.etmcsBusy
					Return "Busy"
				Case TMCall.etmCallState.etmcsConferenced
					Return "Conferenced"
				Case TMCall.etmCallState.etmcsConnected
					Return "Connected"
				Case TMCall.etmCallState.etmcsDialing
					Return "Dialing"
				Case TMCall.etmCallState.etmcsDisconnected
					Return "Disconnected"
				Case TMCall.etmCallState.etmcsOffering
					Return "Offering"
				Case TMCall.etmCallState.etmcsOnHold
					Return "OnHold"
				Case TMCall.etmCallState.etmcsProceeding
					Return "Proceeding"
				Case TMCall.etmCallState.etmcsRingBack
					Return "RingBack"
				Case Else
					Return "Unknown"
			End Select
		Catch ex As Exception
			Return "Unknown"
		End Try
	End Function

	''' <summary>
	''' Creates the text helper, the TAPI object and the provider client, in that order; all later
	''' methods rely on TM and CTIClient existing. On success the line-name list is enabled. On any
	''' failure it is disabled, the error goes to ErrorAction and False is returned.
	''' </summary>
	Friend Function Init() As Boolean
		Init = False
		Try
			TAPIText = New SolsaNor.TAPITextClass
			TAPIText.Init("client")
			TM = New TMTelephony
			TM.Init(Nothing)
			CTIClient = New clsCTIClient
			sctSetEnable.bcmbLineName = True
			RaiseEvent SetEnable()
			Init = True
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)

			sctSetEnable.bcmbLineName = False
			RaiseEvent SetEnable()
			Init = False

		End Try
	End Function

	''' <summary>
	''' Shuts down both back ends and disables all four controls. CTIClient is set to Nothing, so
	''' Init must run again before any provider operation, while TM keeps its reference after its
	''' Uninit.
	''' </summary>
	Friend Sub Uninit()
		Try
			If Not TM Is Nothing Then TM.Uninit()
			If Not CTIClient Is Nothing Then CTIClient.UnInit() : CTIClient = Nothing
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)

		End Try
		' Runs after the Try so the controls are disabled even when shutting down a back end
		' throws.
		With sctSetEnable
			.bcmbLineName = False
			.btxtLineAddress = False
			.bbtnOpenLine = False
			.bbtnCloseLine = False
		End With
		RaiseEvent SetEnable()
	End Sub

	''' <summary>
	''' Fills aProviders with every TAPI line name, followed by the provider name in the last slot.
	''' The upper bound Count - 1 + 1 leaves room for that extra entry: with two TAPI lines the
	''' array holds indexes 0 and 1 for the lines and 2 for the provider.
	''' </summary>
	Friend Function GetProviderList(ByRef aProviders() As String) As Boolean
		Dim TMLine As TMLine
		GetProviderList = False
		Try
			ReDim aProviders(TM.TMLines.Count - 1 + 1)
			Dim nId As Long = 0
			For Each TMLine In TM.TMLines
				aProviders(nId) = TMLine.LineName
				nId = nId + 1
			Next

			aProviders(nId) = CTIClient.ProviderName
			GetProviderList = True
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)

		Finally
			Try
				sctSetEnable.bbtnOpenLine = GetProviderList
				RaiseEvent SetEnable()
			Catch ex As Exception
				ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "Finally error.", False, True)

			End Try

		End Try
	End Function

	''' <summary>
	''' Returns -1 for the provider name, the 1-based position of the first TAPI line with that
	''' name, or 0 when nothing matches or an error occurs. Example: for the third line in
	''' TM.TMLines the loop stops with nId 2 and returns 3, the value later passed to
	''' TM.TMLines.Item.
	''' </summary>
	Private Function GetLineIdByName(ByVal sName As String) As Long
		Dim nLineId As Long = 0
		Try
			' The provider check comes first, so a TAPI line named like the provider is never
			' chosen.
			If Not CTIClient Is Nothing Then
				If sName = CTIClient.ProviderName Then
					nLineId = NO_TSP_LINE_ID
					Exit Try
				End If
			End If

			Dim nId As Long = 0
			Dim TMLine As TMLine
			For Each TMLine In TM.TMLines
				If sName = TMLine.LineName Then
					nLineId = nId + 1
					Exit For
				End If
				nId = nId + 1
			Next
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)

		End Try
		Return nLineId
	End Function

	''' <summary>
	''' Resolves the name and fills sctLineInfo without opening the line. An unknown name yields id
	''' 0, which is passed on to GetLineInfoById as is.
	''' </summary>
	Friend Function GetLineInfoByName(ByVal sName As String) As Boolean
		GetLineInfoByName = False
		Try
			Dim nLineId As Long = GetLineIdByName(sName)

			GetLineInfoByName = GetLineInfoById(nLineId)
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)

			GetLineInfoByName = False
		End Try
	End Function


	''' <summary>
	''' Refreshes sctLineInfo for the line currently recorded in sctLine.
	''' </summary>
	Private Function GetLineInfo() As Boolean
		GetLineInfo = False
		Try
			GetLineInfo = GetLineInfoById(sctLine.nId)
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)

			GetLineInfo = False
		End Try
	End Function

	''' <summary>
	''' Fills sctLineInfo for the provider line (-1) or a 1-based TAPI line id and returns True. If
	''' reading the TAPI line fails, False is returned and fields assigned before the failure keep
	''' their new values. sctLineInfo.nId and bOpen are not written here.
	''' </summary>
	Friend Function GetLineInfoById(ByVal _nId As Long) As Boolean
		GetLineInfoById = False
		Try
			' The provider line has fixed capabilities: one active call and no hold, conference,
			' forward or transfer.
			If _nId = NO_TSP_LINE_ID Then
				sctLineInfo.sLineName = CTIClient.LineName
				sctLineInfo.sPhoneNum = CTIClient.LineName
				sctLineInfo.nMaxCallNum = 1
				sctLineInfo.nMaxHoldNum = 0
				sctLineInfo.nMaxConferenceNum = 0
				sctLineInfo.nMaxForwardNum = 0
				sctLineInfo.nMaxTransferNum = 0
			Else
				sctLineInfo.sLineName = TM.TMLines.Item(_nId).LineName
				sctLineInfo.sPhoneNum = TM.TMLines.Item(_nId).TelephoneNumber
				sctLineInfo.nMaxCallNum = CType(TM.TMLines.Item(_nId).TAPILine, SolsaNor._TAPILine).MaxNumActiveCalls
				sctLineInfo.nMaxHoldNum = CType(TM.TMLines.Item(_nId).TAPILine, SolsaNor._TAPILine).MaxNumOnHoldCalls
				sctLineInfo.nMaxConferenceNum = CType(TM.TMLines.Item(_nId).TAPILine, SolsaNor._TAPILine).MaxNumConference
				sctLineInfo.nMaxForwardNum = CType(TM.TMLines.Item(_nId).TAPILine, SolsaNor._TAPILine).MaxNumTransConf
				sctLineInfo.nMaxTransferNum = CType(TM.TMLines.Item(_nId).TAPILine, SolsaNor._TAPILine).MaxNumTransConf
			End If

			GetLineInfoById = True


		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)

			GetLineInfoById = False

		End Try
	End Function

	''' <summary>
	''' Shows the configuration dialog of a TAPI line chosen by name. The provider line has no
	''' dialog, so it returns False.
	''' </summary>
	Friend Function OpenLineDialog(ByVal sLineName As String) As Boolean
		OpenLineDialog = False
		Try
			Dim nTSPLineID As Long = GetLineIdByName(sLineName)
			If nTSPLineID = NO_TSP_LINE_ID Then
				OpenLineDialog = False
				Exit Function
			End If

			' A name with no match reaches here as id 0 and is handed to TMLines.Item unchanged;
			' any exception from that lookup is reported and False returned.
			With TM.TMLines.Item(nTSPLineID)
				.LineConfigDialog(0)
			End With

			OpenLineDialog = True
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)

			OpenLineDialog = False
		End Try
	End Function

	''' <summary>
	''' Opens the named line, then reads its capabilities into sctLineInfo. The result reflects only
	''' the open: a failure inside GetLineInfo is not passed back.
	''' </summary>
	Friend Function Line_Open_And_Properties_Read(ByVal _sLineName As String) As Boolean
		Line_Open_And_Properties_Read = False
		Try
			If OpenLineByName(_sLineName) Then
                   GetLineInfo()
				Line_Open_And_Properties_Read = True
			End If
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)

		End Try
	End Function

	''' <summary>
	''' Opens either the provider line or a TAPI line and records it in sctLine. The provider branch
	''' initialises CTIClient and marks the line open without checking a result. The TAPI branch
	''' finds the name, opens the line and records it only if the line then reports itself open. A
	''' name that matches nothing returns False and leaves the state untouched.
	''' </summary>
	Private Function OpenLineByName(ByVal sName As String) As Boolean
		OpenLineByName = False
		Dim TMLine As TMLine
		Dim nId As Long
		Dim nLine As Long

		Try
			' Compared before the TAPI search, so the provider name always takes this branch.
			' CTIClient must have been created by Init; otherwise this access throws and the Catch
			' resets the state.
			If sName = CTIClient.ProviderName Then
                   CTIClient.Init()
			    OpenLineByName = True
				With sctLine
					.nId = NO_TSP_LINE_ID
					.sLineName = sName
					.sPhoneNum = sName
					.bOpen = True
				End With
				With sctSetEnable
					.bbtnCloseLine = True
					.bbtnOpenLine = False
				End With
				RaiseEvent SetEnable()
                   Exit Try
               End If
			' Same 1-based numbering as GetLineIdByName: a match at position nLine gives nId =
			' nLine + 1, so nId stays 0 when the loop finds nothing.
			nLine = 0
			For Each TMLine In TM.TMLines
				If sName = TMLine.LineName Then
					nId = nLine + 1
					Exit For
				End If
				nLine = nLine + 1
			Next

			' A nonzero nId means a line was found. If LineOpen returns False, nothing changes and
			' the function returns False. Only after LineOpen succeeds is IsOpen checked, and the
			' line's own telephone number is stored so the TM handlers can use it as the local
			' party of a call.
			If nId Then
                   If TM.TMLines.Item(nId).LineOpen Then
                       If TM.TMLines.Item(nId).IsOpen Then
                           OpenLineByName = True
                           With sctLine
                               .nId = nId
                               .sLineName = sName
                               .sPhoneNum = TM.TMLines.Item(nId).TelephoneNumber
                               .bOpen = True
                           End With
                           With sctSetEnable
                               .bbtnCloseLine = True
                               .bbtnOpenLine = False
                           End With
                           RaiseEvent SetEnable()
                       Else
                           OpenLineByName = False
                           With sctLine
                               .nId = 0
                               .sLineName = ""
                               .sPhoneNum = ""
                               .bOpen = False
                           End With
                           With sctSetEnable
                               .bbtnCloseLine = False
                               .bbtnOpenLine = True
                           End With
                           RaiseEvent SetEnable()
                       End If
                   End If
               End If
		Catch ex As Exception
			' Any exception leaves no line recorded and the open button enabled, the same outcome
			' as the not-open path.
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)

			OpenLineByName = False
			With sctLine
				.nId = 0
				.sLineName = ""
				.sPhoneNum = ""
				.bOpen = False
			End With
			With sctSetEnable
				.bbtnCloseLine = False
				.bbtnOpenLine = True
			End With
			RaiseEvent SetEnable()

		End Try
	End Function

	''' <summary>
	''' Closes whatever sctLine refers to and resets it to the closed state (nId 0, empty strings),
	''' with the line list and open button enabled. For a TAPI line that is open, the reset happens
	''' only if LineClose succeeds. When LineClose fails, sctLine and the flags stay as they were
	''' and False is returned.
	''' </summary>
	Friend Function CloseLine() As Boolean
		CloseLine = False
		Try
			' The provider line is closed by shutting its client down; no result is checked.
			If sctLine.nId = NO_TSP_LINE_ID Then
                   CTIClient.UnInit()
				With sctLine
					.bOpen = False
					.sLineName = ""
					.nId = 0
					.sPhoneNum = ""
				End With
				With sctSetEnable
					.bcmbLineName = True
					.btxtLineAddress = False
					.bbtnOpenLine = True
					.bbtnCloseLine = False
				End With
				RaiseEvent SetEnable()
				CloseLine = True
                   Exit Try
               End If

               ' IsOpen is tested first, so a line that is already closed is simply reset without
               ' calling LineClose.
               If TM.TMLines.Item(sctLine.nId).IsOpen Then
			    If TM.TMLines.Item(sctLine.nId).LineClose Then
				    With sctLine
					    .bOpen = False
					    .sLineName = ""
						.nId = 0
					    .sPhoneNum = ""
				    End With
				    With sctSetEnable
					    .bcmbLineName = True
					    .btxtLineAddress = False
					    .bbtnOpenLine = True
					    .bbtnCloseLine = False
				    End With
				    RaiseEvent SetEnable()
                       CloseLine = True
			    Else
                       CloseLine = False
                   End If
			Else
			    With sctLine
				    .bOpen = False
				    .sLineName = ""
					.nId = 0
				    .sPhoneNum = ""
			    End With
			    With sctSetEnable
				    .bcmbLineName = True
				    .btxtLineAddress = False
				    .bbtnOpenLine = True
				    .bbtnCloseLine = False
			    End With
			    RaiseEvent SetEnable()
                   CloseLine = True
               End If

		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)

               CloseLine = False
		End Try
	End Function

	''' <summary>
	''' Turns a newly seen TAPI call into an sCall and raises CallAdd; states not listed raise
	''' nothing. Every case fills the same fields and differs only in how the two numbers are
	''' chosen. The remote number is TMCall.Address. The local number is the TAPI caller or called
	''' id for Offering calls, but sctLine.sPhoneNum for all other states.
	''' </summary>
	Private Sub TM_CallAdded(ByRef TMCall As TMCall) Handles TM.CallAdded
		Dim CallStruct As sCall

		Try

			' LogMe already checks bLogTapi; testing here as well skips building the log text.
			If bLogTapi = True Then LogCall(TMCall)

			Select Case TMCall.State

				Case TMCall.etmCallState.etmcsOffering
					If TMCall.Origin = TMCall.etmCallOrigin.etmcoInbound Then
						CallStruct.bInbound = True
						CallStruct.bOutbound = False
						CallStruct.sCallerPhoneNum = TMCall.Address
						CallStruct.sCalledPhoneNum = CType(TMCall.TAPICall, SolsaNor._TAPICall).CalledID
                       Else
						CallStruct.bInbound = False
						CallStruct.bOutbound = True
						CallStruct.sCallerPhoneNum = CType(TMCall.TAPICall, SolsaNor._TAPICall).CallerID
                           CallStruct.sCalledPhoneNum = TMCall.Address

                           ' Non-empty only while LineMakeCall is dialing. The number passed as
                           ' sPhoneNumClip replaces TMCall.Address, so listeners see the number
                           ' the caller of LineMakeCall supplied.
                           If sLastPhoneNumberClip <> "" Then
                               CallStruct.bIsMyMakeCall = True
                               CallStruct.sCalledPhoneNum = sLastPhoneNumberClip
                           End If
                       End If

					CallStruct.nStatus = TMCall.etmCallState.etmcsOffering
					CallStruct.sId = TMCall.Key
					CallStruct.bCanConference = TMCall.CanConference
					CallStruct.bCanHold = TMCall.CanHold
					CallStruct.bCanTransfer = TMCall.CanTransfer
					RaiseEvent CallAdd(CallStruct)

				' A raw state of 0 is grouped with Dialing, so such a call still reaches listeners
				' as a new call.
				Case 0, TMCall.etmCallState.etmcsDialing
					If TMCall.Origin = TMCall.etmCallOrigin.etmcoInbound Then
						CallStruct.bInbound = True
						CallStruct.bOutbound = False
						CallStruct.sCallerPhoneNum = TMCall.Address
						CallStruct.sCalledPhoneNum = sctLine.sPhoneNum
					Else
						CallStruct.bInbound = False
						CallStruct.bOutbound = True
						CallStruct.sCallerPhoneNum = sctLine.sPhoneNum
						CallStruct.sCalledPhoneNum = TMCall.Address

                           If sLastPhoneNumberClip <> "" Then
                               CallStruct.bIsMyMakeCall = True
                               CallStruct.sCalledPhoneNum = sLastPhoneNumberClip
                           End If

                       End If
					' nStatus comes from the case constant rather than TMCall.State, which is what
					' turns state 0 into etmcsDialing for listeners.
					CallStruct.nStatus = TMCall.etmCallState.etmcsDialing
					CallStruct.sId = TMCall.Key
					CallStruct.bCanConference = TMCall.CanConference
					CallStruct.bCanHold = TMCall.CanHold
					CallStruct.bCanTransfer = TMCall.CanTransfer
					RaiseEvent CallAdd(CallStruct)

				' This case and the ones after it repeat the Dialing mapping and differ only in
				' the nStatus they report.
				Case TMCall.etmCallState.etmcsBusy
					If TMCall.Origin = TMCall.etmCallOrigin.etmcoInbound Then
						CallStruct.bInbound = True
						CallStruct.bOutbound = False
						CallStruct.sCallerPhoneNum = TMCall.Address
						CallStruct.sCalledPhoneNum = sctLine.sPhoneNum
					Else
						CallStruct.bInbound = False
						CallStruct.bOutbound = True
                           CallStruct.sCallerPhoneNum = sctLine.sPhoneNum
						CallStruct.sCalledPhoneNum = TMCall.Address

                           If sLastPhoneNumberClip <> "" Then
                               CallStruct.bIsMyMakeCall = True
                               CallStruct.sCalledPhoneNum = sLastPhoneNumberClip
                           End If
                       End If
					CallStruct.nStatus = TMCall.etmCallState.etmcsBusy
					CallStruct.sId = TMCall.Key
					CallStruct.bCanConference = TMCall.CanConference
					CallStruct.bCanHold = TMCall.CanHold
					CallStruct.bCanTransfer = TMCall.CanTransfer
					RaiseEvent CallAdd(CallStruct)

				Case TMCall.etmCallState.etmcsConnected
					If TMCall.Origin = TMCall.etmCallOrigin.etmcoInbound Then
						CallStruct.bInbound = True
						CallStruct.bOutbound = False
						CallStruct.sCallerPhoneNum = TMCall.Address
						CallStruct.sCalledPhoneNum = sctLine.sPhoneNum
					Else
						CallStruct.bInbound = False
						CallStruct.bOutbound = True
						CallStruct.sCallerPhoneNum = sctLine.sPhoneNum
						CallStruct.sCalledPhoneNum = TMCall.Address

                           If sLastPhoneNumberClip <> "" Then
                               CallStruct.bIsMyMakeCall = True
                               CallStruct.sCalledPhoneNum = sLastPhoneNumberClip
                           End If
                       End If
					CallStruct.nStatus = TMCall.etmCallState.etmcsConnected
					CallStruct.sId = TMCall.Key
					CallStruct.bCanConference = TMCall.CanConference
					CallStruct.bCanHold = TMCall.CanHold
					CallStruct.bCanTransfer = TMCall.CanTransfer
					RaiseEvent CallAdd(CallStruct)

				Case TMCall.etmCallState.etmcsOnHold
					If TMCall.Origin = TMCall.etmCallOrigin.etmcoInbound Then
						CallStruct.bInbound = True
						CallStruct.bOutbound = False
						CallStruct.sCallerPhoneNum = TMCall.Address
						CallStruct.sCalledPhoneNum = sctLine.sPhoneNum
					Else
						CallStruct.bInbound = False
						CallStruct.bOutbound = True
						CallStruct.sCallerPhoneNum = sctLine.sPhoneNum
						CallStruct.sCalledPhoneNum = TMCall.Address

                           If sLastPhoneNumberClip <> "" Then
                               CallStruct.bIsMyMakeCall = True
                               CallStruct.sCalledPhoneNum = sLastPhoneNumberClip
                           End If
                       End If
					CallStruct.nStatus = TMCall.etmCallState.etmcsOnHold
					CallStruct.sId = TMCall.Key
					CallStruct.bCanConference = TMCall.CanConference
					CallStruct.bCanHold = TMCall.CanHold
					CallStruct.bCanTransfer = TMCall.CanTransfer
					RaiseEvent CallAdd(CallStruct)

				Case TMCall.etmCallState.etmcsConferenced
					If TMCall.Origin = TMCall.etmCallOrigin.etmcoInbound Then
						CallStruct.bInbound = True
						CallStruct.bOutbound = False
						CallStruct.sCallerPhoneNum = TMCall.Address
						CallStruct.sCalledPhoneNum = sctLine.sPhoneNum
					Else
						CallStruct.bInbound = False
						CallStruct.bOutbound = True
						CallStruct.sCallerPhoneNum = sctLine.sPhoneNum
						CallStruct.sCalledPhoneNum = TMCall.Address

                           If sLastPhoneNumberClip <> "" Then
                               CallStruct.bIsMyMakeCall = True
                               CallStruct.sCalledPhoneNum = sLastPhoneNumberClip
                           End If

                       End If
					CallStruct.nStatus = TMCall.etmCallState.etmcsConferenced
					CallStruct.sId = TMCall.Key
					CallStruct.bCanConference = TMCall.CanConference
					CallStruct.bCanHold = TMCall.CanHold
					CallStruct.bCanTransfer = TMCall.CanTransfer
					RaiseEvent CallAdd(CallStruct)

				Case TMCall.etmCallState.etmcsDisconnected
					If TMCall.Origin = TMCall.etmCallOrigin.etmcoInbound Then
						CallStruct.bInbound = True
						CallStruct.bOutbound = False
						CallStruct.sCallerPhoneNum = TMCall.Address
						CallStruct.sCalledPhoneNum = sctLine.sPhoneNum
					Else
						CallStruct.bInbound = False
						CallStruct.bOutbound = True
						CallStruct.sCallerPhoneNum = sctLine.sPhoneNum
						CallStruct.sCalledPhoneNum = TMCall.Address

                           If sLastPhoneNumberClip <> "" Then
                               CallStruct.bIsMyMakeCall = True
                               CallStruct.sCalledPhoneNum = sLastPhoneNumberClip
                           End If
                       End If
					CallStruct.nStatus = TMCall.etmCallState.etmcsDisconnected
					CallStruct.sId = TMCall.Key
					CallStruct.bCanConference = TMCall.CanConference
					CallStruct.bCanHold = TMCall.CanHold
					CallStruct.bCanTransfer = TMCall.CanTransfer
					RaiseEvent CallAdd(CallStruct)

				Case TMCall.etmCallState.etmcsProceeding
					If TMCall.Origin = TMCall.etmCallOrigin.etmcoInbound Then
						CallStruct.bInbound = True
						CallStruct.bOutbound = False
						CallStruct.sCallerPhoneNum = TMCall.Address
						CallStruct.sCalledPhoneNum = sctLine.sPhoneNum
					Else
						CallStruct.bInbound = False
						CallStruct.bOutbound = True
						CallStruct.sCallerPhoneNum = sctLine.sPhoneNum
						CallStruct.sCalledPhoneNum = TMCall.Address

                           If sLastPhoneNumberClip <> "" Then
                               CallStruct.bIsMyMakeCall = True
                               CallStruct.sCalledPhoneNum = sLastPhoneNumberClip
                           End If

                       End If
					CallStruct.nStatus = TMCall.etmCallState.etmcsProceeding
					CallStruct.sId = TMCall.Key
					CallStruct.bCanConference = TMCall.CanConference
					CallStruct.bCanHold = TMCall.CanHold
					CallStruct.bCanTransfer = TMCall.CanTransfer
					RaiseEvent CallAdd(CallStruct)

				Case TMCall.etmCallState.etmcsRingBack
					If TMCall.Origin = TMCall.etmCallOrigin.etmcoInbound Then
						CallStruct.bInbound = True
						CallStruct.bOutbound = False
						CallStruct.sCallerPhoneNum = TMCall.Address
						CallStruct.sCalledPhoneNum = sctLine.sPhoneNum
					Else
						CallStruct.bInbound = False
						CallStruct.bOutbound = True
						CallStruct.sCallerPhoneNum = sctLine.sPhoneNum
						CallStruct.sCalledPhoneNum = TMCall.Address

                           If sLastPhoneNumberClip <> "" Then
                               CallStruct.bIsMyMakeCall = True
                               CallStruct.sCalledPhoneNum = sLastPhoneNumberClip
                           End If

                       End If
					CallStruct.nStatus = TMCall.etmCallState.etmcsRingBack
					CallStruct.sId = TMCall.Key
					CallStruct.bCanConference = TMCall.CanConference
					CallStruct.bCanHold = TMCall.CanHold
					CallStruct.bCanTransfer = TMCall.CanTransfer
					RaiseEvent CallAdd(CallStruct)

               End Select

           Catch ex As Exception
               ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)

		End Try
	End Sub

	''' <summary>
	''' Re-raises a TAPI state change as CallChanged. Unlike TM_CallAdded, every state takes the
	''' local number from the TAPI caller or called id rather than sctLine.sPhoneNum. There is no
	''' state 0 case, and the clip number from LineMakeCall is never applied, so bIsMyMakeCall is
	''' always False in these events.
	''' </summary>
	Private Sub TM_CallChanged(ByRef TMCall As TMCall) Handles TM.CallChanged
		Dim CallStruct As sCall
		Try

			If bLogTapi = True Then LogCall(TMCall)

			' A state not listed below raises no CallChanged event.
			Select Case TMCall.State

				Case TMCall.etmCallState.etmcsOffering
					If TMCall.Origin = TMCall.etmCallOrigin.etmcoInbound Then
						CallStruct.bInbound = True
						CallStruct.bOutbound = False
						CallStruct.sCallerPhoneNum = TMCall.Address
						CallStruct.sCalledPhoneNum = CType(TMCall.TAPICall, SolsaNor._TAPICall).CalledID
					Else
						CallStruct.bInbound = False
						CallStruct.bOutbound = True
						CallStruct.sCallerPhoneNum = CType(TMCall.TAPICall, SolsaNor._TAPICall).CallerID
						CallStruct.sCalledPhoneNum = TMCall.Address
					End If
					CallStruct.nStatus = TMCall.etmCallState.etmcsOffering
					CallStruct.sId = TMCall.Key
                       CallStruct.bCanConference = TMCall.CanConference
					CallStruct.bCanHold = TMCall.CanHold
					CallStruct.bCanTransfer = TMCall.CanTransfer
                       RaiseEvent CallChanged(CallStruct)

				Case TMCall.etmCallState.etmcsDialing
					If TMCall.Origin = TMCall.etmCallOrigin.etmcoInbound Then
						CallStruct.bInbound = True
                           CallStruct.bOutbound = False
                           CallStruct.sCallerPhoneNum = TMCall.Address
                           CallStruct.sCalledPhoneNum = CType(TMCall.TAPICall, SolsaNor._TAPICall).CalledID
                       Else
						CallStruct.bInbound = False
						CallStruct.bOutbound = True
						CallStruct.sCallerPhoneNum = CType(TMCall.TAPICall, SolsaNor._TAPICall).CallerID
						CallStruct.sCalledPhoneNum = TMCall.Address
                       End If
                       CallStruct.nStatus = TMCall.etmCallState.etmcsDialing
                       CallStruct.sId = TMCall.Key
                       CallStruct.bCanConference = TMCall.CanConference
                       CallStruct.bCanHold = TMCall.CanHold
                       CallStruct.bCanTransfer = TMCall.CanTransfer
                       RaiseEvent CallChanged(CallStruct)

                   ' Each remaining case repeats the Offering mapping with its own nStatus.
                   Case TMCall.etmCallState.etmcsBusy
					If TMCall.Origin = TMCall.etmCallOrigin.etmcoInbound Then
						CallStruct.bInbound = True
                           CallStruct.bOutbound = False
                           CallStruct.sCallerPhoneNum = TMCall.Address
                           CallStruct.sCalledPhoneNum = CType(TMCall.TAPICall, SolsaNor._TAPICall).CalledID
                       Else
						CallStruct.bInbound = False
						CallStruct.bOutbound = True
						CallStruct.sCallerPhoneNum = CType(TMCall.TAPICall, SolsaNor._TAPICall).CallerID
						CallStruct.sCalledPhoneNum = TMCall.Address
                       End If
                       CallStruct.nStatus = TMCall.etmCallState.etmcsBusy
                       CallStruct.sId = TMCall.Key
                       CallStruct.bCanConference = TMCall.CanConference
                       CallStruct.bCanHold = TMCall.CanHold
                       CallStruct.bCanTransfer = TMCall.CanTransfer
                       RaiseEvent CallChanged(CallStruct)

                   Case TMCall.etmCallState.etmcsConnected
					If TMCall.Origin = TMCall.etmCallOrigin.etmcoInbound Then
						CallStruct.bInbound = True
                           CallStruct.bOutbound = False
                           CallStruct.sCallerPhoneNum = TMCall.Address
                           CallStruct.sCalledPhoneNum = CType(TMCall.TAPICall, SolsaNor._TAPICall).CalledID
                       Else
						CallStruct.bInbound = False
						CallStruct.bOutbound = True
						CallStruct.sCallerPhoneNum = CType(TMCall.TAPICall, SolsaNor._TAPICall).CallerID
						CallStruct.sCalledPhoneNum = TMCall.Address
                       End If
                       CallStruct.nStatus = TMCall.etmCallState.etmcsConnected
                       CallStruct.sId = TMCall.Key
                       CallStruct.bCanConference = TMCall.CanConference
                       CallStruct.bCanHold = TMCall.CanHold
                       CallStruct.bCanTransfer = TMCall.CanTransfer
                       RaiseEvent CallChanged(CallStruct)

                   Case TMCall.etmCallState.etmcsOnHold
					If TMCall.Origin = TMCall.etmCallOrigin.etmcoInbound Then
						CallStruct.bInbound = True
                           CallStruct.bOutbound = False
                           CallStruct.sCallerPhoneNum = TMCall.Address
                           CallStruct.sCalledPhoneNum = CType(TMCall.TAPICall, SolsaNor._TAPICall).CalledID
                       Else
						CallStruct.bInbound = False
						CallStruct.bOutbound = True
						CallStruct.sCallerPhoneNum = CType(TMCall.TAPICall, SolsaNor._TAPICall).CallerID
						CallStruct.sCalledPhoneNum = TMCall.Address
                       End If
                       CallStruct.nStatus = TMCall.etmCallState.etmcsOnHold
                       CallStruct.sId = TMCall.Key
                       CallStruct.bCanConference = TMCall.CanConference
                       CallStruct.bCanHold = TMCall.CanHold
                       CallStruct.bCanTransfer = TMCall.CanTransfer
                       RaiseEvent CallChanged(CallStruct)

                   Case TMCall.etmCallState.etmcsConferenced
					If TMCall.Origin = TMCall.etmCallOrigin.etmcoInbound Then
						CallStruct.bInbound = True
                           CallStruct.bOutbound = False
                           CallStruct.sCallerPhoneNum = TMCall.Address
                           CallStruct.sCallerPhoneNum = TMCall.Address
                           CallStruct.sCalledPhoneNum = CType(TMCall.TAPICall, SolsaNor._TAPICall).CalledID
                       Else
						CallStruct.bInbound = False
						CallStruct.bOutbound = True
						CallStruct.sCallerPhoneNum = CType(TMCall.TAPICall, SolsaNor._TAPICall).CallerID
						CallStruct.sCalledPhoneNum = TMCall.Address
                       End If
                       CallStruct.nStatus = TMCall.etmCallState.etmcsConferenced
                       CallStruct.sId = TMCall.Key
                       CallStruct.bCanConference = TMCall.CanConference
                       CallStruct.bCanHold = TMCall.CanHold
                       CallStruct.bCanTransfer = TMCall.CanTransfer
                       RaiseEvent CallChanged(CallStruct)

                   Case TMCall.etmCallState.etmcsProceeding
					If TMCall.Origin = TMCall.etmCallOrigin.etmcoInbound Then
						CallStruct.bInbound = True
                           CallStruct.bOutbound = False
                           CallStruct.sCallerPhoneNum = TMCall.Address
                           CallStruct.sCalledPhoneNum = CType(TMCall.TAPICall, SolsaNor._TAPICall).CalledID
                       Else
						CallStruct.bInbound = False
						CallStruct.bOutbound = True
						CallStruct.sCallerPhoneNum = CType(TMCall.TAPICall, SolsaNor._TAPICall).CallerID
						CallStruct.sCalledPhoneNum = TMCall.Address
                       End If
                       CallStruct.nStatus = TMCall.etmCallState.etmcsProceeding
                       CallStruct.sId = TMCall.Key
                       CallStruct.bCanConference = TMCall.CanConference
                       CallStruct.bCanHold = TMCall.CanHold
                       CallStruct.bCanTransfer = TMCall.CanTransfer
                       RaiseEvent CallChanged(CallStruct)

                   Case TMCall.etmCallState.etmcsRingBack
					If TMCall.Origin = TMCall.etmCallOrigin.etmcoInbound Then
						CallStruct.bInbound = True
                           CallStruct.bOutbound = False
                           CallStruct.sCallerPhoneNum = TMCall.Address
                           CallStruct.sCalledPhoneNum = CType(TMCall.TAPICall, SolsaNor._TAPICall).CalledID
                       Else
						CallStruct.bInbound = False
						CallStruct.bOutbound = True
						CallStruct.sCallerPhoneNum = CType(TMCall.TAPICall, SolsaNor._TAPICall).CallerID
						CallStruct.sCalledPhoneNum = TMCall.Address
                       End If
                       CallStruct.nStatus = TMCall.etmCallState.etmcsRingBack
                       CallStruct.sId = TMCall.Key
                       CallStruct.bCanConference = TMCall.CanConference
                       CallStruct.bCanHold = TMCall.CanHold
                       CallStruct.bCanTransfer = TMCall.CanTransfer
                       RaiseEvent CallChanged(CallStruct)

                   Case TMCall.etmCallState.etmcsDisconnected
					If TMCall.Origin = TMCall.etmCallOrigin.etmcoInbound Then
						CallStruct.bInbound = True
                           CallStruct.bOutbound = False
                           CallStruct.sCallerPhoneNum = TMCall.Address
                           CallStruct.sCalledPhoneNum = CType(TMCall.TAPICall, SolsaNor._TAPICall).CalledID
                       Else
						CallStruct.bInbound = False
						CallStruct.bOutbound = True
						CallStruct.sCallerPhoneNum = CType(TMCall.TAPICall, SolsaNor._TAPICall).CallerID
						CallStruct.sCalledPhoneNum = TMCall.Address
                       End If
                       CallStruct.nStatus = TMCall.etmCallState.etmcsDisconnected
                       CallStruct.sId = TMCall.Key
                       CallStruct.bCanConference = TMCall.CanConference
                       CallStruct.bCanHold = TMCall.CanHold
                       CallStruct.bCanTransfer = TMCall.CanTransfer
                       RaiseEvent CallChanged(CallStruct)

               End Select
           Catch ex As Exception
               ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)

		End Try
	End Sub

	''' <summary>
	''' Only the key is passed on in an otherwise empty structure. LogCall is called here without
	''' checking bLogTapi, but LogMe still writes nothing unless it is set.
	''' </summary>
	Private Sub TM_CallRemoved(ByRef TMCall As TMCall) Handles TM.CallRemoved
		Dim CallStruct As New sCall
		Try
			LogCall(TMCall)

               CallStruct.sId = TMCall.Key
               RaiseEvent CallRemoved(CallStruct)
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
		End Try
	End Sub

	''' <summary>
	''' Dials sPhoneNumTapi on the open line and returns the back end's result. sPhoneNumClip is
	''' held in sLastPhoneNumberClip only while the dial call runs, so call-added events handled in
	''' that window are marked as this client's own call and show the clip number as the called
	''' party.
	''' </summary>
	Friend Function LineMakeCall(ByVal sPhoneNumTapi As String, ByVal sPhoneNumClip As String) As Boolean
		Dim sLog As String = ""
		LineMakeCall = False
		Try
			If bLogTapi = True Then
				sLog = sLog & "+++++++++++++++" & vbNewLine
				sLog = sLog & "MakeCall: " & sPhoneNumTapi & vbNewLine
				LogMe(sLog)
			End If
               ' Stored before dialling so events handled during CallMake or MakeCall can see it.
               sLastPhoneNumberClip = sPhoneNumClip

               If sctLine.nId = NO_TSP_LINE_ID Then
			    LineMakeCall = CTIClient.MakeCall(sPhoneNumTapi)
		    Else
                   With TM.TMLines.Item(sctLine.nId)
                       LineMakeCall = .CallMake(sPhoneNumTapi, False)
                   End With
               End If
               ' Cleared on both the normal and the exception path, so events for later calls are
               ' not marked as own calls.
               sLastPhoneNumberClip = ""
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
               sLastPhoneNumberClip = ""
               LineMakeCall = False
		End Try
	End Function

	''' <summary>
	''' Answers the call whose key matches on the open TAPI line. On the provider line the key is
	''' ignored and CTIClient.Answer is called. If no TAPI call has the key, nothing is answered and
	''' False is returned.
	''' </summary>
	Friend Function LineAnswerCall(ByVal sCallKey As String) As Boolean
		Dim TMCall As TMCall

		LineAnswerCall = False
		Try
		If sctLine.nId = NO_TSP_LINE_ID Then
		    LineAnswerCall = CTIClient.Answer
		Else
		    ' Only the open line's calls are searched, and the first call with a matching key is
		    ' used.
		    For Each TMCall In TM.TMLines.Item(sctLine.nId).Calls
			    If sCallKey = TMCall.Key Then
				    LineAnswerCall = TMCall.CallAnswer
				    Exit For
			    End If
               Next TMCall
           End If
	Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)

			LineAnswerCall = False
		End Try
	End Function

	''' <summary>
	''' Drops the call with the given key on the open TAPI line. The provider line ignores the key
	''' and calls CTIClient.Drop.
	''' </summary>
	Friend Function LineDropCall(ByVal sCallKey As String) As Boolean
		Dim TMCall As TMCall

		LineDropCall = False
		Try
			If sctLine.nId = NO_TSP_LINE_ID Then
                   LineDropCall = CTIClient.Drop
               Else
                   For Each TMCall In TM.TMLines.Item(sctLine.nId).Calls
                       ' With an empty key the first call in the collection matches, so an empty
                       ' key drops whichever call comes first.
                       If sCallKey = TMCall.Key Or sCallKey = "" Then
                           LineDropCall = TMCall.CallDrop
                           Exit For
                       End If
                   Next TMCall
               End If
           Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)

			LineDropCall = False
		End Try
	End Function

	''' <summary>
	''' Hold, unhold, redirect, transfer and conference work only on TAPI lines. On the provider
	''' line each returns False without contacting the client, and on a TAPI line an unmatched key
	''' also returns False.
	''' </summary>
	Friend Function LineHoldCall(ByVal sCallKey As String) As Boolean
		Dim TMCall As TMCall

		LineHoldCall = False
		Try
               If sctLine.nId = NO_TSP_LINE_ID Then
                   LineHoldCall = False
               Else
                   For Each TMCall In TM.TMLines.Item(sctLine.nId).Calls
                       If sCallKey = TMCall.Key Then
                           LineHoldCall = TMCall.CallHold
                           Exit For
                       End If
                   Next TMCall
               End If
           Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)

			LineHoldCall = False
		End Try
	End Function

	''' <summary>
	''' Unhold goes through the underlying TAPI call object rather than a TMCall method.
	''' </summary>
	Friend Function LineUnHoldCall(ByVal sCallKey As String) As Boolean
		Dim TMCall As TMCall

		LineUnHoldCall = False
		Try
               If sctLine.nId = NO_TSP_LINE_ID Then
                   LineUnHoldCall = False
               Else
			For Each TMCall In TM.TMLines.Item(sctLine.nId).Calls
					If sCallKey = TMCall.Key Then
				    LineUnHoldCall = CType(TMCall.TAPICall, SolsaNor._TAPICall).LineUnHold
				    Exit For
			    End If
               Next TMCall
           End If
           Catch ex As Exception
               ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
               LineUnHoldCall = False
		End Try
	End Function

	''' <summary>
	''' Redirects the matched call to sPhoneNum and returns CallRedirect's result.
	''' </summary>
	Friend Function LineRedirectCall(ByVal sCallKey As String, ByVal sPhoneNum As String) As Boolean
		Dim TMCall As TMCall

		LineRedirectCall = False
		Try
               If sctLine.nId = NO_TSP_LINE_ID Then
                   LineRedirectCall = False
               Else
                   For Each TMCall In TM.TMLines.Item(sctLine.nId).Calls
                       If sCallKey = TMCall.Key Then
                           LineRedirectCall = TMCall.CallRedirect(sPhoneNum)
                           Exit For
                       End If
                   Next TMCall
               End If
           Catch ex As Exception
               ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)

               LineRedirectCall = False
		End Try
	End Function

	''' <summary>
	''' Uses the same key lookup as the other Line* methods and returns the result of CallTransfer,
	''' which is called without arguments.
	''' </summary>
	Friend Function LineTransferCall(ByVal sCallKey As String) As Boolean
		Dim TMCall As TMCall

		LineTransferCall = False
		Try
               If sctLine.nId = NO_TSP_LINE_ID Then
                   LineTransferCall = False
               Else
                   For Each TMCall In TM.TMLines.Item(sctLine.nId).Calls
                       If sCallKey = TMCall.Key Then
                           LineTransferCall = TMCall.CallTransfer()
                           Exit For
                       End If
                   Next TMCall
               End If
           Catch ex As Exception
               ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)

               LineTransferCall = False
		End Try
	End Function

''' <summary>
''' Same lookup and False cases as the transfer method; returns the result of CallConference on the
''' matched call.
''' </summary>
Friend Function LineConferenceCall(ByVal sCallKey As String) As Boolean
		Dim TMCall As TMCall

		LineConferenceCall = False
		Try
                   If sctLine.nId = NO_TSP_LINE_ID Then
                       LineConferenceCall = False
                   Else
                       For Each TMCall In TM.TMLines.Item(sctLine.nId).Calls
						If sCallKey = TMCall.Key Then
							LineConferenceCall = TMCall.CallConference()
                               Exit For
                           End If
                       Next TMCall
                   End If
               Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)

			LineConferenceCall = False
		End Try
	End Function

	'CTIClient--------------------------------------------------------------------------------------------

	Private Sub CTIClient_CallAdded(ByRef structCall As sCall) Handles CTIClient.CallAdded
		' Forwards provider call-added events as CallAdd, but only for Offering, Connected,
		' Disconnected and RingBack; other states are dropped. An outbound call seen while
		' LineMakeCall is dialing gets bIsMyMakeCall and the clip number, the same rule
		' TM_CallAdded applies. structCall is ByRef, so these edits also change the caller's
		' structure.
		Try

               Select Case structCall.nStatus

                   Case TMCall.etmCallState.etmcsOffering

                       If structCall.bOutbound = True Then
                           If sLastPhoneNumberClip <> "" Then
                               structCall.bIsMyMakeCall = True
                               structCall.sCalledPhoneNum = sLastPhoneNumberClip
                           End If
                       End If

                       RaiseEvent CallAdd(structCall)

                   Case TMCall.etmCallState.etmcsConnected

                       If structCall.bOutbound = True Then
                           If sLastPhoneNumberClip <> "" Then
                               structCall.bIsMyMakeCall = True
                               structCall.sCalledPhoneNum = sLastPhoneNumberClip
                           End If
                       End If

                       RaiseEvent CallAdd(structCall)

                   Case TMCall.etmCallState.etmcsDisconnected

                       If structCall.bOutbound = True Then
                           If sLastPhoneNumberClip <> "" Then
                               structCall.bIsMyMakeCall = True
                               structCall.sCalledPhoneNum = sLastPhoneNumberClip
                           End If
                       End If

                       RaiseEvent CallAdd(structCall)

                   Case TMCall.etmCallState.etmcsRingBack

                       If structCall.bOutbound = True Then
                           If sLastPhoneNumberClip <> "" Then
                               structCall.bIsMyMakeCall = True
                               structCall.sCalledPhoneNum = sLastPhoneNumberClip
                           End If
                       End If

                       RaiseEvent CallAdd(structCall)

               End Select

           Catch ex As Exception
               ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)

		End Try
	End Sub

	Private Sub CTIClient_CallChanged(ByRef structCall As sCall) Handles CTIClient.CallChanged
		' Passes provider changes through unchanged for the same four states as
		' CTIClient_CallAdded; other states raise nothing, and the clip number is not applied
		' here.
		Try

               Select Case structCall.nStatus

                   Case TMCall.etmCallState.etmcsOffering
                       RaiseEvent CallChanged(structCall)

                   Case TMCall.etmCallState.etmcsConnected
                       RaiseEvent CallChanged(structCall)

                   Case TMCall.etmCallState.etmcsRingBack
                       RaiseEvent CallChanged(structCall)

                   Case TMCall.etmCallState.etmcsDisconnected
                       RaiseEvent CallChanged(structCall)

               End Select

           Catch ex As Exception
               ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)

		End Try
	End Sub

	Private Sub CTIClient_CallRemoved(ByRef structCall As sCall) Handles CTIClient.CallRemoved
		' Forwards the provider's whole structure, not only the key as the TAPI removal path does.
		Try
               RaiseEvent CallRemoved(structCall)
           Catch ex As Exception
               ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)

		End Try
	End Sub

End Class
