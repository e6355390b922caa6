' Keeps an in-memory list of call records (TheCall) and keeps it in step with live call objects
' (clsActiveCall). Add creates a record under a "P_" protocol key. ChangeStatus, _ChangeDelay and
' _ChangeName update that record, and the three-argument Remove marks it as ended. Each of these
' sets EX_Sql* flags on the record and raises a Friend event so listeners can refresh. Read and
' Write move the whole list through the SQL store when myApp.oDatabase.IsDb is set, falling back
' to the local store. Private helpers map TMCall states to PeldeVexCallStateEnum values and icon
' index strings.
Imports braraVio.AnceWindows

<ComClass()> _
Public Class Calls

    ''' <summary>
    ''' A VB Collection of TheCall objects keyed by protocol list key strings; integer positions
    ''' into it start at 1.
    ''' </summary>
    Private mCalls As New Collection
    ''' <summary>
    ''' Set by SetSelected and resolved only when SelectedItem is read, so it may name a key that is
    ''' not in mCalls.
    ''' </summary>
    Private mSelectedItemKey As String

#Region " Constructor & collection base implementation"
    Const gcMod As String = "clsProtocolCalls"

    ''' <summary>
    ''' Write and Read try oMainDatabse first when a database is available and use oLocalDatabse as
    ''' the fallback; without one, only the local store is used.
    ''' </summary>
    Private oLocalDatabse As New clsProtocolDbLocal
    Private oMainDatabse As New clsProtocolDbSql

    ''' <summary>
    ''' Lets callers use For Each over the stored TheCall records.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator
        GetEnumerator = mCalls.GetEnumerator
    End Function

    Public ReadOnly Property Count() As Integer
        Get
            Count = mCalls.Count()
        End Get
    End Property

    ''' <summary>
    ''' The integer is passed to Collection.Item, so positions start at 1; an out-of-range position
    ''' or a non-TheCall entry returns Nothing instead of throwing.
    ''' </summary>
    Public ReadOnly Property Item(ByVal varItem As Integer) As TheCall
        Get
            Try
                Return CType(mCalls.Item(varItem), TheCall)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' An unset or stale selection key makes the keyed lookup throw, which is caught, so Nothing is
    ''' returned.
    ''' </summary>
    Public ReadOnly Property SelectedItem() As TheCall
        Get
            Try
                Return CType(mCalls.Item(mSelectedItemKey), TheCall)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns False only when Collection.Clear throws; the error is first reported through
    ''' ErrorAction.
    ''' </summary>
    Public Function Clear() As Boolean
        Try
            mCalls.Clear()
            Clear = True
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            Clear = False
        End Try
    End Function

    ''' <summary>
    ''' Drops the entry at a 1-based position without raising any event or setting database flags,
    ''' unlike the three-argument Remove.
    ''' </summary>
    Public Function Remove(ByVal Index As Integer) As Boolean
        Try
            mCalls.Remove(Index)
            Remove = True
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            Remove = False
        End Try
    End Function
#End Region

#Region " ----- Raising Events -----"

    ''' <summary>
    ''' Each event is raised after the record has been updated, and carries the same TheCall
    ''' instance that is stored in mCalls.
    ''' </summary>
    Friend Event CallAdd(ByVal oCall As TheCall)
    Friend Event CallChangedStatus(ByVal oCall As TheCall)
    Friend Event CallDisconnected(ByVal oCall As TheCall)

    Friend Event ChangeDelay(ByVal oCall As TheCall)
    Friend Event ChangeName(ByVal oCall As TheCall)

#End Region

#Region " ----- Call list saving and loading -----"

    ''' <summary>
    ''' With a database, the local store is written only if the main write reports failure. The
    ''' warning appears only when every store tried has failed or an exception occurred.
    ''' </summary>
    Friend Sub Write()
        Dim bRet As Boolean

        Try
            bRet = True

            If myApp.oDatabase.IsDb Then
                If oMainDatabse.WriteRecords(mCalls) = False Then
                    If oLocalDatabse.WriteRecords(mCalls) = False Then
                        bRet = False
                    End If
                End If
            Else
                If oLocalDatabse.WriteRecords(mCalls) = False Then
                    bRet = False
                End If
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            bRet = False
        End Try

        If bRet = False Then
            WarningMessage(myApp.Lang.Text(99, "Call list could not be saved."))
        End If

    End Sub


    ''' <summary>
    ''' The ReadRecords calls fill mCalls in place. Only the main store receives recordLimit; the
    ''' local read takes just the user name.
    ''' </summary>
    Friend Sub Read(ByVal recordLimit As Integer)
        Dim bRet As Boolean
        Dim oCall As TheCall

        Try
            bRet = True

            If myApp.oDatabase.IsDb Then
                If oMainDatabse.ReadRecords(mCalls, myApp.GetUserName, recordLimit) = False Then
                    If oLocalDatabse.ReadRecords(mCalls, myApp.GetUserName) = False Then
                        bRet = False
                    End If
                End If
            Else
                If oLocalDatabse.ReadRecords(mCalls, myApp.GetUserName) = False Then
                    bRet = False
                End If
            End If

            ' Runs even when both reads failed, announcing through CallAdd each record that mCalls
            ' holds at this point.
            For Each oCall In mCalls
                RaiseEvent CallAdd(oCall)
            Next

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            bRet = False
        End Try

        If bRet = False Then
            WarningMessage(myApp.Lang.Text(98, "An error occurred while loading the call list."))
        End If

    End Sub

    ''' <summary>
    ''' Returns False without touching the database for an empty key. An unknown key throws on
    ''' lookup, is reported, and also yields False. EX_IsSaved and EX_SqlUpdate are set only when
    ''' the database save succeeds.
    ''' </summary>
    Friend Function SaveRecord(ByVal sProtocolKey As String, ByVal sSaveTable As String, _
                                ByVal bDisplay As Boolean, ByVal sDisplayExp As String, _
                                ByVal sDisplayValue As String, ByVal sDisplayValueOid As String) As Boolean
        Dim oCall As TheCall

        Try
            SaveRecord = False

            If sProtocolKey <> "" Then
                oCall = mCalls(sProtocolKey)

                If myApp.oDatabase.SaveRecord(oCall, sSaveTable, bDisplay, sDisplayExp, sDisplayValue, sDisplayValueOid) Then
                    oCall.EX_IsSaved = True
                    oCall.EX_SqlUpdate = True
                    SaveRecord = True
                End If
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            SaveRecord = False
        End Try

    End Function

#End Region

#Region " ----- Call handling -----"

    ''' <summary>
    ''' The key built here is used both as the Collection key and as the list view key, so
    ''' GetProtocolListKey must not repeat a value. A duplicate key makes Collection.Add throw; the
    ''' error is caught, and the call is neither stored nor announced.
    ''' </summary>
    Friend Sub Add(ByVal _oCall As clsActiveCall)
        Dim oCall As New TheCall
        Dim sProtocolListKey As String

        Try
            sProtocolListKey = "P_" & GetProtocolListKey()

            oCall.EX_PhoneKey = _oCall.sPhoneKey
            oCall.EX_ActiveListKey = _oCall.sActiveListKey
            oCall.EX_ProtocolListKey = sProtocolListKey
            oCall.EX_ListViewKey = sProtocolListKey

            oCall.EX_BeginTime = _oCall.sctCall.dtBegin
            oCall.EX_ConnectedTime = _oCall.dtDuration

            ' For an outbound call the called number is the external party. For an inbound call
            ' the roles swap. For example, a call from 0301234 to 22 gives external 0301234,
            ' internal 22, and the name of the active incoming definition for "22".
            If _oCall.sctCall.bOutbound Then
                oCall.EX_ExternalPhoneNo = _oCall.sctCall.sCalledPhoneNum
                oCall.EX_InternalPhoneNo = _oCall.sctCall.sCallerPhoneNum
            Else
                oCall.EX_ExternalPhoneNo = _oCall.sctCall.sCallerPhoneNum
                oCall.EX_InternalPhoneNo = _oCall.sctCall.sCalledPhoneNum
                oCall.EX_InternalName = GetInternalName(_oCall.sctCall.sCalledPhoneNum)
            End If

            oCall.EX_Inbound = _oCall.sctCall.bInbound
            oCall.EX_Outbound = _oCall.sctCall.bOutbound

            oCall.EX_State = GetBraravioState(_oCall.sctCall.nStatus)

            ' The flag is only ever raised, never lowered, so a call that reached Connected once
            ' keeps counting as connected through later states.
            If oCall.EX_WasConnected = False Then
                oCall.EX_WasConnected = WasConnected(_oCall.sctCall.nStatus)
            End If

            oCall.EX_IconIndex = GetIconIndex(_oCall.sctCall.nStatus)

            oCall.EX_User = myApp.GetUserName
            ' Marks the record as new; the keyed path of Remove relies on this flag to insert the
            ' finished call into the main database.
            oCall.EX_SqlInsert = True

            ' The event follows the Add, so listeners can already find the record by its key.
            mCalls.Add(oCall, sProtocolListKey)

            RaiseEvent CallAdd(oCall)

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Two lookup paths. With a protocol key, the record is fetched directly, and an unknown key
    ''' throws, is reported, and raises no event. Without one, records are scanned for a matching
    ''' active list key. Both paths apply the same field updates.
    ''' </summary>
    Friend Sub ChangeStatus(ByVal _oCall As clsActiveCall)
        Dim oCall As TheCall

        Try
            If _oCall.sProtocolListKey <> "" Then
                oCall = mCalls(_oCall.sProtocolListKey)

                oCall.EX_State = GetBraravioState(_oCall.sctCall.nStatus)
                oCall.EX_IconIndex = GetIconIndex(_oCall.sctCall.nStatus)

                If _oCall.sctCall.bOutbound Then
                    oCall.EX_ExternalPhoneNo = _oCall.sctCall.sCalledPhoneNum
                    oCall.EX_InternalPhoneNo = _oCall.sctCall.sCallerPhoneNum
                Else
                    oCall.EX_ExternalPhoneNo = _oCall.sctCall.sCallerPhoneNum
                    oCall.EX_InternalPhoneNo = _oCall.sctCall.sCalledPhoneNum
                    oCall.EX_InternalName = GetInternalName(_oCall.sctCall.sCalledPhoneNum)
                End If

                If oCall.EX_WasConnected = False Then
                    oCall.EX_WasConnected = WasConnected(_oCall.sctCall.nStatus)
                End If

                oCall.EX_SqlUpdate = True

                RaiseEvent CallChangedStatus(oCall)

            Else
                ' Only the first match is updated. If no record matches, nothing changes and no
                ' event is raised.
                For Each oCall In mCalls
                    If oCall.EX_ActiveListKey = _oCall.sActiveListKey Then

                        oCall.EX_State = GetBraravioState(_oCall.sctCall.nStatus)
                        oCall.EX_IconIndex = GetIconIndex(_oCall.sctCall.nStatus)

                        If _oCall.sctCall.bOutbound Then
                            oCall.EX_ExternalPhoneNo = _oCall.sctCall.sCalledPhoneNum
                            oCall.EX_InternalPhoneNo = _oCall.sctCall.sCallerPhoneNum
                        Else
                            oCall.EX_ExternalPhoneNo = _oCall.sctCall.sCallerPhoneNum
                            oCall.EX_InternalPhoneNo = _oCall.sctCall.sCalledPhoneNum
                            oCall.EX_InternalName = GetInternalName(_oCall.sctCall.sCalledPhoneNum)
                        End If

                        If oCall.EX_WasConnected = False Then
                            oCall.EX_WasConnected = WasConnected(_oCall.sctCall.nStatus)
                        End If

                        oCall.EX_SqlUpdate = True

                        RaiseEvent CallChangedStatus(oCall)

                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Marks the call as ended but keeps it in mCalls. The keyed path checks Contains first, so an
    ''' unknown key is silently ignored.
    ''' </summary>
    Friend Sub Remove(ByVal sPhoneId As String, ByVal sActiveListKey As String, ByVal sProtocolListKey As String)
        Dim oCall As TheCall

        Try
            If sProtocolListKey <> "" Then
                If mCalls.Contains(sProtocolListKey) Then
                    oCall = mCalls(sProtocolListKey)

                    ' Disconnect clears EX_ActiveListKey. This is what later allows DeleteRecord
                    ' to accept the record, and it stops active-key scans from matching it.
                    Disconnect(oCall)
                    oCall.EX_SqlUpdate = True

                    ' Only the keyed path writes the record to the main database here, and only
                    ' for records created through Add while a database is available.
                    If oCall.EX_SqlInsert AndAlso myApp.oDatabase.IsDb Then
                        oMainDatabse.Insert(oCall)
                    End If

                    RaiseEvent CallDisconnected(oCall)
                End If
            Else
                ' The fallback scan ends the first record whose active list key matches; no
                ' database insert happens on this path.
                For Each oCall In mCalls

                    If oCall.EX_ActiveListKey = sActiveListKey Then
                        Disconnect(oCall)
                        oCall.EX_SqlUpdate = True

                        RaiseEvent CallDisconnected(oCall)

                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Called repeatedly while a call is pending. Each call refreshes the times and advances the
    ''' icon one step through ChangeIcon, so successive calls animate the icon.
    ''' </summary>
    Friend Sub _ChangeDelay(ByVal _oCall As clsActiveCall)
        Dim oCall As TheCall

        Try
            If _oCall.sProtocolListKey <> "" Then
                If mCalls.Contains(_oCall.sProtocolListKey) Then
                    oCall = mCalls.Item(_oCall.sProtocolListKey)

                    oCall.EX_BeginTime = _oCall.sctCall.dtBegin
                    oCall.EX_ConnectedTime = _oCall.dtDuration
                    ' For example, "2" becomes "3", "4" wraps back to "0", and "9" wraps to "5".
                    oCall.EX_IconIndex = ChangeIcon(oCall)

                    oCall.EX_SqlUpdate = True

                    RaiseEvent ChangeDelay(oCall)

                End If
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the name found for the call into EX_CallerName. Unknown or empty keys leave every
    ''' record unchanged.
    ''' </summary>
    Friend Sub _ChangeName(ByVal _oCall As clsActiveCall)
        Dim oCall As TheCall

        Try
            If _oCall.sProtocolListKey <> "" Then
                If mCalls.Contains(_oCall.sProtocolListKey) Then
                    oCall = mCalls.Item(_oCall.sProtocolListKey)

                    oCall.EX_CallerName = _oCall.sFindName
                    oCall.EX_SqlUpdate = True
                    RaiseEvent ChangeName(oCall)
                End If
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

#End Region

#Region " ----- Get ----- "

    ''' <summary>
    ''' Returns "" for an empty key. For a key not in mCalls, it returns "" after ErrorAction
    ''' reports the failed lookup.
    ''' </summary>
    Friend Function GetExternalNumByProtocolKey _
    (ByVal sProtocolKey As String) As String
        Dim oCall As TheCall

        GetExternalNumByProtocolKey = ""

        Try
            If sProtocolKey <> "" Then
                oCall = mCalls(sProtocolKey)
                GetExternalNumByProtocolKey = oCall.EX_ExternalPhoneNo
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

    ''' <summary>
    ''' Only flags the record with EX_SqlRemove; it stays in mCalls. Records still linked to a live
    ''' call (a non-empty EX_ActiveListKey) are refused, as are empty or unknown keys.
    ''' </summary>
    Friend Function DeleteRecord(ByVal sProtocolListKey As String) As Boolean
        Dim oCall As TheCall

        DeleteRecord = False

        Try
            If sProtocolListKey <> "" Then
                If mCalls.Contains(sProtocolListKey) Then
                    oCall = mCalls(sProtocolListKey)

                    If oCall.EX_ActiveListKey = "" Then
                        oCall.EX_SqlRemove = True
                        DeleteRecord = True
                    Else
                        DeleteRecord = False
                    End If
                Else
                    DeleteRecord = False
                End If
            Else
                DeleteRecord = False
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup pattern as the external number getter: "" for an empty or unknown key.
    ''' </summary>
    Friend Function GetNoteTitleByProtocolKey _
    (ByVal sProtocolKey As String) As String
        Dim oCall As TheCall

        GetNoteTitleByProtocolKey = ""

        Try
            If sProtocolKey <> "" Then
                oCall = mCalls(sProtocolKey)
                GetNoteTitleByProtocolKey = oCall.EX_NoteTitle
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns "" for an empty or unknown key, as the note title getter does.
    ''' </summary>
    Friend Function GetNoteBodyByProtocolKey _
    (ByVal sProtocolKey As String) As String
        Dim oCall As TheCall

        GetNoteBodyByProtocolKey = ""

        Try
            If sProtocolKey <> "" Then
                oCall = mCalls(sProtocolKey)
                GetNoteBodyByProtocolKey = oCall.EX_NoteBody
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

#End Region

#Region " ----- Set ----- "

    ''' <summary>
    ''' Setting the title also flags the record for an SQL update. An unknown key is reported and
    ''' leaves everything unchanged.
    ''' </summary>
    Friend Sub SetNoteTitleByProtocolKey _
    (ByVal sProtocolKey As String, ByVal sNoteTitle As String)
        Dim oCall As TheCall

        Try
            If sProtocolKey <> "" Then
                oCall = mCalls(sProtocolKey)
                oCall.EX_NoteTitle = sNoteTitle
                oCall.EX_SqlUpdate = True
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    ''' <summary>
    ''' Mirrors SetNoteTitleByProtocolKey for the note body.
    ''' </summary>
    Friend Sub SetNoteBodyByProtocolKey(ByVal sProtocolKey As String, ByVal sNoteBody As String)
        Dim oCall As TheCall

        Try
            If sProtocolKey <> "" Then
                oCall = mCalls(sProtocolKey)
                oCall.EX_NoteBody = sNoteBody
                oCall.EX_SqlUpdate = True
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    ''' <summary>
    ''' True only after SaveRecord has succeeded for this key. It is False for empty or unknown
    ''' keys.
    ''' </summary>
    Friend Function GetIsSavedProtocolKey _
    (ByVal sProtocolKey As String) As Boolean
        Dim oCall As TheCall

        GetIsSavedProtocolKey = False

        Try
            If sProtocolKey <> "" Then
                oCall = mCalls(sProtocolKey)
                GetIsSavedProtocolKey = oCall.EX_IsSaved
            End If

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try

    End Function


    ''' <summary>
    ''' Stores the key without validation; a bad key only shows up as Nothing from SelectedItem.
    ''' </summary>
    Friend Sub SetSelected(ByVal sProtocolKey As String)

        Try
            mSelectedItemKey = sProtocolKey

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub


#End Region

#Region " ----- Private helpers -----"

    ''' <summary>
    ''' Searches the incoming definitions from the configuration. The first record whose number
    ''' matches exactly and whose activ is "1" supplies the name. A matching but inactive record is
    ''' skipped and the search goes on.
    ''' </summary>
    Private Function GetInternalName(ByVal sNumber As String) As String
        Dim sName As String
        Dim oRecord As clsConfiguration.rIncomingRecord
        Dim oInc As Collection

        sName = ""

        Try
            oInc = myApp.oConfiguration.GetIncomingDef

            ' A missing or empty definition list, or no active match, leaves the result as "".
            If oInc IsNot Nothing AndAlso oInc.Count > 0 Then
                For Each rRec As clsConfiguration.rIncomingRecord In oInc
                    oRecord = rRec

                    If oRecord.number = sNumber Then
                        If oRecord.activ = "1" Then
                            sName = oRecord.name
                            Exit For
                        End If
                    End If
                Next

            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            sName = ""
        End Try

        Return sName
    End Function

    ''' <summary>
    ''' Cycles the icon through two separate five-step loops, "0" to "4" and "5" to "9". Any other
    ''' index is returned unchanged, so connected, held or ended icons never animate.
    ''' </summary>
    Private Function ChangeIcon(ByVal _oCall As TheCall) As String

        ChangeIcon = _oCall.EX_IconIndex

        Try
            ' The cycles line up with GetIconIndex: offering calls start at "0" and dialing,
            ' ring-back or proceeding calls at "5", so each kind animates within its own set.
            Select Case _oCall.EX_IconIndex
                Case "0" : ChangeIcon = "1"
                Case "1" : ChangeIcon = "2"
                Case "2" : ChangeIcon = "3"
                Case "3" : ChangeIcon = "4"
                Case "4" : ChangeIcon = "0"
                Case "5" : ChangeIcon = "6"
                Case "6" : ChangeIcon = "7"
                Case "7" : ChangeIcon = "8"
                Case "8" : ChangeIcon = "9"
                Case "9" : ChangeIcon = "5"
                Case Else : ChangeIcon = _oCall.EX_IconIndex
            End Select
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try

    End Function

    ''' <summary>
    ''' Any state not listed keeps the default "111". For example, Busy gives "17" and OnHold gives
    ''' "18".
    ''' </summary>
    Private Function GetIconIndex(ByVal nStatus As TMCall.etmCallState) As String

        GetIconIndex = "111"

        Try
            Select Case nStatus
                Case TMCall.etmCallState.etmcsDialing : GetIconIndex = "5"
                Case TMCall.etmCallState.etmcsRingBack : GetIconIndex = "5"
                Case TMCall.etmCallState.etmcsProceeding : GetIconIndex = "5"
                Case TMCall.etmCallState.etmcsOffering : GetIconIndex = "0"
                Case TMCall.etmCallState.etmcsConnected : GetIconIndex = "12"
                Case TMCall.etmCallState.etmcsDisconnected : GetIconIndex = "13"
                Case TMCall.etmCallState.etmcsBusy : GetIconIndex = "17"
                Case TMCall.etmCallState.etmcsOnHold : GetIconIndex = "18"
                Case TMCall.etmCallState.etmcsConferenced : GetIconIndex = "11"
            End Select

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

    ''' <summary>
    ''' Busy maps to ORGDATA_CALLSTATE_NONE, the same value returned for any state that is not
    ''' listed.
    ''' </summary>
    Friend Function GetBraravioState(ByVal nStatus As TMCall.etmCallState) As PeldeVexCallStateEnum
        Try
            GetBraravioState = PeldeVexCallStateEnum.ORGDATA_CALLSTATE_NONE

            Select Case nStatus
                Case TMCall.etmCallState.etmcsDialing : GetBraravioState = PeldeVexCallStateEnum.ORGDATA_CALLSTATE_DIALING
                Case TMCall.etmCallState.etmcsRingBack : GetBraravioState = PeldeVexCallStateEnum.ORGDATA_CALLSTATE_RINGBACK
                Case TMCall.etmCallState.etmcsProceeding : GetBraravioState = PeldeVexCallStateEnum.ORGDATA_CALLSTATE_PROCEEDING
                Case TMCall.etmCallState.etmcsOffering : GetBraravioState = PeldeVexCallStateEnum.ORGDATA_CALLSTATE_OFFERING
                Case TMCall.etmCallState.etmcsConnected : GetBraravioState = PeldeVexCallStateEnum.ORGDATA_CALLSTATE_CONNECTED
                Case TMCall.etmCallState.etmcsDisconnected : GetBraravioState = PeldeVexCallStateEnum.ORGDATA_CALLSTATE_DISCONNECTED
                Case TMCall.etmCallState.etmcsBusy : GetBraravioState = PeldeVexCallStateEnum.ORGDATA_CALLSTATE_NONE
                Case TMCall.etmCallState.etmcsOnHold : GetBraravioState = PeldeVexCallStateEnum.ORGDATA_CALLSTATE_ONHOLD
                Case TMCall.etmCallState.etmcsConferenced : GetBraravioState = PeldeVexCallStateEnum.ORGDATA_CALLSTATE_CONFERENCED
            End Select

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Function

    ''' <summary>
    ''' Only the Connected state counts; the callers make the flag stick once it is set.
    ''' </summary>
    Private Function WasConnected(ByVal nStatus As TMCall.etmCallState) As Boolean
        Try
            If nStatus = TMCall.etmCallState.etmcsConnected Then
                WasConnected = True
            Else
                WasConnected = False
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            WasConnected = False
        End Try
    End Function

    ''' <summary>
    ''' A call that was connected gets the Disconnected state and icon "13". A call that never
    ''' connected keeps its last state and gets icon "16" if inbound, otherwise "10".
    ''' </summary>
    Private Sub Disconnect(ByVal oCall As TheCall)
        Try
            If oCall.EX_WasConnected Then
                oCall.EX_State = GetBraravioState(TMCall.etmCallState.etmcsDisconnected)
                oCall.EX_IconIndex = "13"
            Else
                If oCall.Inbound Then
                    oCall.EX_IconIndex = "16"
                Else
                    oCall.EX_IconIndex = "10"
                End If

            End If

            ' Clearing both keys detaches the record from the live call, so later scans by active
            ' list key no longer find it.
            oCall.EX_ActiveListKey = ""
            oCall.EX_PhoneKey = ""

        Catch ex As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub


#End Region

End Class
