' Converts between in-memory call objects and rows of the PELDEVEX_CallLog table in the database
' server. ReadRecords fetches one user's rows, turns each into a call through GetRecordAsObject
' and puts it at the front of a Collection. WriteRecords walks a Collection and hands each call to
' InsertRecord, DeleteRecord or UpdateRecord according to its EX_Sql flags, while Insert writes a
' single call at once. The record id read into EX_LocalDbIndex is what lets UpdateRecord and
' DeleteRecord find the same row again, so WriteRecords only inserts calls that lack it.
' Exceptions are caught in each method and passed to ErrorAction, and the method then returns
' False.
Option Strict Off
Option Explicit On

''' <summary>
''' Moves calls between a Collection of TheCall objects and the PELDEVEX_CallLog table. The EX_Sql
''' flags on each call decide what is written.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> Friend Class clsProtocolDbSql

    Private Const gcMod As String = ("clsProtocolDbSql")
    Private Const bLogMe As Boolean = False

#Region "Private Functions, which allow to transform Data between the Collection an the Db"


    Private Sub LogMe(ByVal sMessage As String)
        Exit Sub
    End Sub

    ''' <summary>
    ''' Builds a call from record i of a value array indexed as (field, record), where the field
    ''' position comes from orgFieldName. Each value goes through its text form before conversion,
    ''' so a value that cannot be parsed, such as an empty date, throws out of here and ends the
    ''' read in ReadRecords' catch.
    ''' </summary>
    Private Function GetRecordAsObject(ByRef aValues(,) As Object, ByVal i As Integer) As TheCall


        Dim oCall As TheCall
        oCall = New TheCall
        GetRecordAsObject = Nothing

        Dim sListViewKey As String
        ' Both list keys get the same fresh value with a "P_" prefix; ReadRecords uses it as the
        ' Collection key, so it must differ from every key already in that Collection.
        sListViewKey = "P_" & GetProtocolListKey()

        oCall.EX_ProtocolListKey = sListViewKey
        oCall.EX_ListViewKey = sListViewKey


        ''''''''''''''''''''
        ' fields from database

        oCall.EX_BeginTime = CDate(aValues(orgFieldName.orgBeginTime, i).ToString)

        ' The duration is written as a time on the default Date, which the database server keeps
        ' on its own base day (a COM DATE puts it on 30.12.1899), so only the time of day turns
        ' back into the duration. For example, a stored 00:01:30 reads back as 90 seconds.
        oCall.EX_ConnectedTime = CDate(aValues(orgFieldName.orgConnectedTime, i).ToString).TimeOfDay

        oCall.EX_ExternalPhoneNo = CStr(aValues(orgFieldName.orgExternalPhoneNo, i).ToString)
        oCall.EX_Inbound = CBool(aValues(orgFieldName.orgInbound, i).ToString)
        oCall.EX_Outbound = CBool(aValues(orgFieldName.orgOutbound, i).ToString)
        oCall.EX_State = CLng(aValues(orgFieldName.orgState, i).ToString)
        oCall.EX_WasConnected = CBool(aValues(orgFieldName.orgWasConnected, i).ToString)
        oCall.EX_IconIndex = CStr(aValues(orgFieldName.orgImageIndex, i).ToString)
        oCall.EX_CallerName = CStr(aValues(orgFieldName.orgCallerName, i).ToString)
        oCall.EX_Charges = CDec(aValues(orgFieldName.orgCharges, i).ToString)
        oCall.EX_ChargeUnits = CStr(aValues(orgFieldName.orgChargeUnits, i).ToString)
        oCall.EX_InternalName = CStr(aValues(orgFieldName.orgInternalName, i).ToString)
        oCall.EX_InternalPhoneNo = CStr(aValues(orgFieldName.orgInternalPhoneNo, i).ToString)
        oCall.EX_NoteBody = CStr(aValues(orgFieldName.orgNoteBody, i).ToString)
        oCall.EX_NoteTitle = CStr(aValues(orgFieldName.orgNoteTitle, i).ToString)
        oCall.EX_User = CStr(aValues(orgFieldName.orgUserName, i).ToString)

        ' Tapi info is NOT in Db
        oCall.EX_PhoneKey = "RM"

        ''''''''''''''''''''''''''''''''''''''''
        'Housekeeping Fields for Db
        oCall.EX_LocalDbIndex = aValues(-2, i).ToString
        oCall.EX_IsSaved = CBool(aValues(orgFieldName.orgIsSaved, i).ToString)

        GetRecordAsObject = oCall


    End Function
#End Region


    ''' <summary>
    ''' Loads calls of sUserName into oCollection and returns True once the loop ends or the limit
    ''' count is reached. Each new call goes before position 1, so the last record read ends up
    ''' first: records read as A, B, C are held as C, B, A. When no database is open it returns
    ''' False without any message.
    ''' </summary>
    Friend Function ReadRecords(ByRef oCollection As Collection, ByVal sUserName As String, ByVal count As Integer) As Boolean

        Dim oDB As Interop.DbServer.Database
        Dim oTable As Interop.DbServer.Table

        Try

            Dim iRecordCounter As Integer

            ReadRecords = False

            oDB = myApp.oDatabase.GetDB

            If oDB Is Nothing = False Then

                oTable = oDB.Tables("PELDEVEX_CallLog")

                If oTable Is Nothing = False Then

                    oTable.Indexes.SetActiveIndex("UserNameDate")

                    'Sort, set Ranges etc.

                    Dim oFields(11 + 5)
                    ' Fills 17 slots (upper bound 11 + 5), one per listed field, placed by
                    ' orgFieldName; GetRecordAsObject reads the values back at these same
                    ' positions.
                    With oTable
                        oFields(orgFieldName.orgBeginTime) = .Fields("BeginTime")
                        oFields(orgFieldName.orgConnectedTime) = .Fields("ConnectedTime")
                        oFields(orgFieldName.orgExternalPhoneNo) = .Fields("ExternalPhoneNo")
                        oFields(orgFieldName.orgInbound) = .Fields("Inbound")
                        oFields(orgFieldName.orgOutbound) = .Fields("Outbound")
                        oFields(orgFieldName.orgState) = .Fields("State")
                        oFields(orgFieldName.orgWasConnected) = .Fields("WasConnected")
                        oFields(orgFieldName.orgImageIndex) = .Fields("ImageIndex")
                        oFields(orgFieldName.orgCallerName) = .Fields("CallerName")
                        oFields(orgFieldName.orgCharges) = .Fields("Charges")
                        oFields(orgFieldName.orgChargeUnits) = .Fields("ChargeUnits")
                        oFields(orgFieldName.orgInternalName) = .Fields("InternalName")
                        oFields(orgFieldName.orgInternalPhoneNo) = .Fields("InternalPhoneNo")
                        oFields(orgFieldName.orgNoteBody) = .Fields("NoteBody")
                        oFields(orgFieldName.orgNoteTitle) = .Fields("NoteTitle")
                        oFields(orgFieldName.orgUserName) = .Fields("UserName")
                        oFields(orgFieldName.orgIsSaved) = .Fields("IsSaved")
                    End With

                    Dim aValues(,) As Object

                    Dim oRequest As Interop.DbServer.ParserRequest
                    ' The filter keeps only rows whose UserName equals sUserName, placed inside
                    ' double quotes in the expression text.
                    oRequest = oTable.Parent.Parent.Parser.CreateRequest(oTable.Name & "->UserName = """ & sUserName & """")

                    ' GetValues returns the filtered records as a (field, record) array;
                    ' GetRecordAsObject also reads position -2 of it as the record id stored in
                    ' EX_LocalDbIndex.
                    aValues = oTable.GetValues(oFields, _
                                               -1, _
                                               Interop.DbServer.OrgDbGetValuesEnum.ORGDB_GETVALUES_ALLRECORDS, _
                                               oRequest)

                    Dim oCall As TheCall
                    For i As Integer = aValues.GetLowerBound(1) To aValues.GetUpperBound(1)

                        oCall = GetRecordAsObject(aValues, i)

                        ' Add with a before-index fails on an empty Collection, so the first call
                        ' is added plainly and later ones go to position 1. A key already present
                        ' makes Add throw, which ends the read with False while the calls added so
                        ' far stay in oCollection.
                        If oCollection.Count = 0 Then
                            oCollection.Add(oCall, oCall.EX_ProtocolListKey)
                        Else
                            oCollection.Add(oCall, oCall.EX_ProtocolListKey, 1)
                        End If


                        iRecordCounter = iRecordCounter + 1
                        ' The limit is checked after adding, so count 0 or below still yields one
                        ' record; with count 3 the loop stops right after the third call is added.
                        If count <= iRecordCounter Then GoTo Exit_Function

                    Next

Exit_Function:

                    ReadRecords = True

                Else
                    ' A missing table is reported and ReadRecords keeps the False set at the
                    ' start.
                    ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), "No ""PELDEVEX_CallLog"" table!", "", "", False, True)
                End If

            End If

        Catch Exception As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), Exception.ToString, Exception.Message, "", False, True)
            oDB = Nothing
            oTable = Nothing

            ReadRecords = False

        End Try

        ' Drops both references on every path that reaches the end, including after the catch.
        oDB = Nothing
        oTable = Nothing

    End Function
    ''' <summary>
    ''' Appends one call as a new row, starting from the table's default record and then setting
    ''' every field before Insert stores it. Returns False after reporting when any step throws; the
    ''' call's EX_Sql flags are not touched here.
    ''' </summary>
    Private Function InsertRecord(ByVal oCall As TheCall, ByVal oTable As Interop.DbServer.Table) As Boolean

        InsertRecord = False

        Try


            ' DestHour is never assigned, so it keeps the default Date and serves only as the base
            ' day for the duration.
            Dim DestHour As Date

            oTable.Record = oTable.DefaultRecord()

            ' Set Fields
            oTable.Fields("BeginTime").Value = oCall.EX_BeginTime
            oTable.Fields("CallerName").Value = oCall.EX_CallerName
            ' Charges goes in as Double and State passes through CInt, so a State outside the
            ' Integer range throws and the row is not inserted.
            oTable.Fields("Charges").Value = CDbl(oCall.EX_Charges)
            oTable.Fields("ChargeUnits").Value = oCall.EX_ChargeUnits
            ' Stores the duration as a time on the default Date; GetRecordAsObject reads back its
            ' time of day. For example, 90 seconds is written as 00:01:30 on that date.
            oTable.Fields("ConnectedTime").Value = DestHour + oCall.EX_ConnectedTime
            oTable.Fields("ExternalPhoneNo").Value = oCall.EX_ExternalPhoneNo
            oTable.Fields("Inbound").Value = oCall.EX_Inbound
            oTable.Fields("InternalName").Value = oCall.EX_InternalName
            oTable.Fields("InternalPhoneNo").Value = oCall.EX_InternalPhoneNo
            oTable.Fields("NoteBody").Value = oCall.EX_NoteBody
            oTable.Fields("NoteTitle").Value = oCall.EX_NoteTitle
            oTable.Fields("Outbound").Value = oCall.EX_Outbound
            oTable.Fields("State").Value = CInt(oCall.EX_State)
            oTable.Fields("UserName").Value = oCall.EX_User
            oTable.Fields("WasConnected").Value = oCall.EX_WasConnected
            oTable.Fields("ImageIndex").Value = oCall.EX_IconIndex
            oTable.Fields("IsSaved").Value = oCall.EX_IsSaved

            oTable.Insert()


            InsertRecord = True
            Exit Function

        Catch Exception As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, Exception.ToString, Exception.Message, "", False, True)
            InsertRecord = False
            Exit Function
        End Try

    End Function
    ''' <summary>
    ''' Positions the table on the row whose id is in EX_LocalDbIndex, overwrites all fields with
    ''' the call's values and stores them with Write. When FindOid finds no such row, nothing is
    ''' written and False comes back without a report.
    ''' </summary>
    Private Function UpdateRecord(ByVal oCall As TheCall, ByVal oTable As Interop.DbServer.Table) As Boolean

        UpdateRecord = False

        Try


            Dim DestHour As Date

            If oTable.FindOid(oCall.EX_LocalDbIndex) = True Then
                ' Set Fields
                oTable.Fields("BeginTime").Value = oCall.EX_BeginTime
                oTable.Fields("CallerName").Value = oCall.EX_CallerName
                oTable.Fields("Charges").Value = CDbl(oCall.EX_Charges)
                oTable.Fields("ChargeUnits").Value = oCall.EX_ChargeUnits
                ' Same duration encoding as InsertRecord, so GetRecordAsObject reads it back as
                ' the time of day.
                oTable.Fields("ConnectedTime").Value = DestHour + oCall.EX_ConnectedTime
                oTable.Fields("ExternalPhoneNo").Value = oCall.EX_ExternalPhoneNo
                oTable.Fields("Inbound").Value = oCall.EX_Inbound
                oTable.Fields("InternalName").Value = oCall.EX_InternalName
                oTable.Fields("InternalPhoneNo").Value = oCall.EX_InternalPhoneNo
                oTable.Fields("NoteBody").Value = oCall.EX_NoteBody
                oTable.Fields("NoteTitle").Value = oCall.EX_NoteTitle
                oTable.Fields("Outbound").Value = oCall.EX_Outbound
                oTable.Fields("State").Value = CInt(oCall.EX_State)
                oTable.Fields("UserName").Value = oCall.EX_User
                oTable.Fields("WasConnected").Value = oCall.EX_WasConnected
                oTable.Fields("ImageIndex").Value = oCall.EX_IconIndex
                oTable.Fields("IsSaved").Value = oCall.EX_IsSaved

                oTable.Write()
                UpdateRecord = True


            End If

            Exit Function

        Catch Exception As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, Exception.ToString, Exception.Message, "", False, True)
            UpdateRecord = False
            Exit Function
        End Try

    End Function
    ''' <summary>
    ''' Removes the row whose id is in EX_LocalDbIndex; an id that FindOid cannot find gives False
    ''' with nothing deleted and no report.
    ''' </summary>
    Private Function DeleteRecord(ByVal oCall As TheCall, ByVal oTable As Interop.DbServer.Table) As Boolean

        DeleteRecord = False

        Try

            If oTable.FindOid(oCall.EX_LocalDbIndex) = True Then

                oTable.Delete()
                DeleteRecord = True

            End If

            Exit Function

        Catch Exception As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, Exception.ToString, Exception.Message, "", False, True)
            DeleteRecord = False
            Exit Function
        End Try

    End Function
    ''' <summary>
    ''' Applies each call's pending change and returns True once every call has been visited,
    ''' whatever the single writes returned. The EX_Sql flags are left as they are, so a second call
    ''' acts on the same flags again.
    ''' </summary>
    Friend Function WriteRecords(ByVal oCollection As Collection) As Boolean

        WriteRecords = False

        Dim oDB As Interop.DbServer.Database
        Dim oTable As Interop.DbServer.Table

        Try

            Dim oCall As TheCall

            oDB = myApp.oDatabase.GetDB

            If oDB Is Nothing = False Then

                oTable = oDB.Tables("PELDEVEX_CallLog")

                If oTable Is Nothing = False Then

                    ' With Option Strict Off each item is cast to TheCall on assignment; an item
                    ' of another type throws and ends the pass in the catch with False.
                    For Each oCall In oCollection

                        ' Order sets precedence: a call flagged for both insert and remove is
                        ' never inserted, only deleted if it already has an id, and remove wins
                        ' over update. For example, SqlInsert and SqlRemove both True with an
                        ' empty EX_LocalDbIndex leads to no write at all.
                        If oCall.EX_SqlInsert = True And oCall.EX_SqlRemove = False Then

                            InsertRecord(oCall, oTable)

                        ElseIf oCall.EX_SqlRemove = True And oCall.EX_LocalDbIndex <> "" Then

                            DeleteRecord(oCall, oTable)

                        ElseIf oCall.EX_SqlUpdate = True And oCall.EX_LocalDbIndex <> "" Then

                            UpdateRecord(oCall, oTable)

                        End If


                    Next

                    WriteRecords = True


                Else
                    ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), "No ""PELDEVEX_CallLog"" table!", "", "", False, True)
                End If

            End If

        Catch Exception As Exception
            oDB = Nothing
            oTable = Nothing
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, Exception.ToString, Exception.Message, "", False, True)
            WriteRecords = False
        End Try

        oDB = Nothing
        oTable = Nothing

    End Function

    Friend Function Insert(ByRef oCall As TheCall) As Boolean

        Const cTable As String = "PELDEVEX_CallLog"

        Try


            Dim oDB As Interop.DbServer.Database
            Dim oTable As Interop.DbServer.Table

            oDB = myApp.oDatabase.GetDB
            ' With no open database oDB is Nothing and this line throws, so the catch reports it
            ' and returns False; a missing table instead fails inside InsertRecord.
            oTable = oDB.Tables(cTable)

            If InsertRecord(oCall, oTable) = False Then
                Insert = False
                Exit Function
            End If

            ' The insert flag is cleared only after a successful write, so a later WriteRecords
            ' does not insert the same call again.
            oCall.EX_SqlInsert = False

            Insert = True

            Exit Function

        Catch Exception As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, Exception.ToString, Exception.Message, "", False, True)
            Insert = False
            Exit Function
        End Try

    End Function

End Class
