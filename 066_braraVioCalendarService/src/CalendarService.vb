' Reads calendar entries from tables of a braraVio database server, turns each matching record
' into a Model.Entry, and writes edited entries back. GetEntries scans every readable table for a
' property whose name starts with "cala_setting" and builds a Definition from it. For the three
' known calendar tables it then hands off to GetRecordsFromTable, which builds a parser filter,
' runs a detailed Sum to collect matching record OIDs, and fills each Entry through
' WriteDefaultValues. GetEntry and UpdateEntry each find one record by OID. Every public method
' opens its own session and closes it in a Finally block, so calls share no open session.
Imports log4net
Imports braraVio.Interop
Imports braraVio.Interop.DbServer
Imports braraVio.Calendar.Model
Public Class CalendarService
    Private Const gcsDelim = "#§|"
    ''' <summary>
    ''' Shared by every instance of the class, so all log output from it goes to one logger named
    ''' after CalendarService.
    ''' </summary>
    Private Shared _logger As ILog = LogManager.GetLogger(GetType(CalendarService))

    ''' <summary>
    ''' Returns the usecolor
    ''' </summary>
    Public Function GetUserColor(ByVal username As String, ByVal database As DbServer.Database) As Integer
        ' Any exception raised while looking up the user, the "calA_UserColor" property or its
        ' conversion to Integer is logged as a warning and swallowed, so callers get 0 both for a
        ' real color value of 0 and for a failed read.
        Try
            If _logger.IsDebugEnabled Then
                _logger.DebugFormat("Reading user color for user => {0}", username)
            End If

            Return CType(database.Users(username).PublicProperties("calA_UserColor").Value, Integer)
        Catch ex As Exception
            If _logger.IsWarnEnabled Then
                _logger.Warn(String.Format("Exception while reading user color for user => {0}", username), ex)
            End If
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Passing Nothing for the user list means the record filter in GetRecordsFromTable gets no
    ''' Responsible clause, so entries of all users in the date range are returned.
    ''' </summary>
    Function GetEntries(ByVal database As Database, ByVal startDate As Nullable(Of DateTime), ByVal endDate As Nullable(Of DateTime)) As IList(Of Model.Entry)
        Return GetEntries(database, Nothing, startDate, endDate)
    End Function

    ''' <summary>
    ''' Builds one entry from the record with the given OID. The entry gets only the values set by
    ''' WriteDefaultValues; Definition, Associated and Confidential are left at whatever Entry's
    ''' constructor gives them.
    ''' </summary>
    Function GetEntry(ByVal database As Database, ByVal tableName As String, ByVal recordOid As String) As Model.Entry
        Dim sessionDatabase As DbServer.Database = Nothing

        Try
            Try
                If database Is Nothing Then
                    ' Throwing inside the inner Try routes a missing database through the same
                    ' log-and-rethrow path; sessionDatabase is still Nothing, so the Finally block
                    ' skips Close.
                    Throw New NullReferenceException("database is nothing")
                End If

                ' A fresh session per call keeps this lookup's record position apart from any
                ' other caller using the same database object.
                sessionDatabase = database.NewSession

                Dim entry As Model.Entry = Nothing
                With sessionDatabase.Tables(tableName)
                    If Not .FindOid(recordOid, DbServer.OrgDbNavEnum.orgDbNavCurRecs) Then
                        Throw New Exception(String.Format("record with oid {0} not found", recordOid))
                    End If

                    ' FindOid has moved the table to the found record, so .RecordOid and the field
                    ' reads in WriteDefaultValues all refer to that record.
                    entry = New Model.Entry(.RecordOid)
                    WriteDefaultValues(entry, sessionDatabase.Tables(tableName))
                End With

                Return entry
            Catch ex As Exception
                If _logger.IsErrorEnabled Then
                    _logger.Error("Exception in GetEntries", ex)
                End If
                ' A bare Throw rethrows the original exception with its stack trace after logging.
                Throw
            End Try
        Finally
            ' Runs on success and on failure, so the session opened above is always closed once it
            ' exists.
            If Not sessionDatabase Is Nothing Then
                sessionDatabase.Close()
                sessionDatabase = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Entries from all qualifying tables are gathered into one list in the order the session
    ''' enumerates its tables. An exception from any table aborts the whole call; no partial list is
    ''' returned.
    ''' </summary>
    Function GetEntries(ByVal database As Database, ByVal users As IList(Of String), ByVal startDate As Nullable(Of DateTime), ByVal endDate As Nullable(Of DateTime)) As IList(Of Entry)
        Dim result As New List(Of Entry)
        Dim sessionDatabase As DbServer.Database = Nothing

        Try
            Try
                If database Is Nothing Then
                    Throw New NullReferenceException("database is nothing")
                End If

                sessionDatabase = database.NewSession

                For Each table As braraVio.Interop.DbServer.Table In sessionDatabase.Tables
                    'if a user can not read the table we will ignore the definition
                    If table.CanRead Then
                        Dim goOn As Boolean = False
                        Dim calDef As New Definition
                        ' Each property whose name starts with "cala_setting" overwrites the same
                        ' Definition, so when a table has several such properties the last one
                        ' enumerated wins.
                        For Each [property] As braraVio.Interop.DbServer.Property In table.Properties
                            If [property].Name.ToLower.StartsWith("cala_setting") Then
                                ' The value is split on tabs and fields 0, 1, 4, 5, 6 and 7 are
                                ' read, so a setting must have at least eight tab-separated parts;
                                ' fewer raises IndexOutOfRangeException and ends GetEntries. For
                                ' example, a value with parts 0 to 7 gives Index from part 0,
                                ' InfoPrq from 1, Description from 4, BlockPrq from 5, FieldFrom
                                ' from 6 and FieldTo from 7.
                                Dim values() As String = CStr([property].Value).Split(ControlChars.Tab)
                                goOn = True

                                calDef.InfoPrq = values(1)
                                calDef.BlockPrq = values(5)
                                calDef.Description = values(4)
                                calDef.Table = table.Name
                                calDef.DisplayName = table.DisplayName
                                calDef.Index = values(0)
                                calDef.FieldFrom = values(6)
                                calDef.FieldTo = values(7)

                            End If
                        Next

                        If goOn Then
                            Select Case table.Name
                                ' Only these three table names are queried; a readable table with
                                ' a cala_setting property under any other name is skipped.
                                Case "OSTM_Tasks", "Aktivitaeten", "calA_Termine"
                                    GetRecordsFromTable(result, sessionDatabase, table.Name, users, startDate, endDate, calDef)
                            End Select
                        End If
                    End If
                Next
            Catch ex As Exception
                If _logger.IsErrorEnabled Then
                    _logger.Error("Exception in GetEntries", ex)
                End If
                Throw
            End Try
        Finally
            If Not sessionDatabase Is Nothing Then
                sessionDatabase.Close()
                sessionDatabase = Nothing
            End If
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Appends matching entries to result; it never clears it. startDate and enddate must both have
    ''' values once the table holds records, because their .Value is read to build the filter and an
    ''' empty Nullable throws there.
    ''' </summary>
    Private Sub GetRecordsFromTable(ByRef result As List(Of Entry), ByVal sessionDatabase As Database, ByVal tableName As String, ByVal users As IList(Of String), ByVal startDate As Nullable(Of DateTime), ByVal enddate As Nullable(Of DateTime), ByVal calDef As Definition)
        Try
            Dim tbl As braraVio.Interop.DbServer.Table = sessionDatabase.Tables(tableName)

            With tbl
                ' An empty table returns before the dates are read, so empty tables pass even with
                ' missing dates.
                If tbl.RecCount = 0 Then
                    Return
                End If

                tbl.Indexes.SetActiveIndex("ID", DbServer.OrgDbNavEnum.orgDbNavAllRecs)

                ' Showing both marked and unmarked records lets the Sum below scan every record
                ' whatever its mark state.
                tbl.SetShowMarked(True, braraVio.Interop.DbServer.OrgDbNavEnum.orgDbNavAllRecs)
                tbl.SetShowNotMarked(True, braraVio.Interop.DbServer.OrgDbNavEnum.orgDbNavAllRecs)

                Dim fldEndTime As String = ""
                Dim fldStartTime As String = ""
                Dim fldStartDate As String = ""
                Dim fldTyp As String = ""
                Dim fldDone As String = ""
                Dim fldSubject As String = ""

                Dim fldId As String = ""
                Dim fldprivate As String = ""
                Dim fldResponsible As String = ""

                ' Field references are qualified as "Table->Field" for the parser, e.g.
                ' "calA_Termine->Datum". OSTM_Tasks uses English field names and the other two
                ' tables share the German set. Only the start, end and responsible references feed
                ' the filter below.
                Select Case tableName
                    Case "OSTM_Tasks"
                        fldEndTime = .Name & "->EndDate"
                        fldStartTime = .Name & "->StartDate"
                        fldSubject = .Name & "->Subject"
                        fldId = .Name & "->ID"
                        fldResponsible = .Name & "->Responsible"
                    Case Else
                        fldEndTime = .Name & "->DatumBis"
                        fldStartTime = .Name & "->Datum"
                        fldStartDate = .Name & "->Dauer"
                        fldTyp = .Name & "->Typ"
                        fldDone = .Name & "->Erledigt"
                        fldSubject = .Name & "->Betreff"
                        fldId = .Name & "->Id"
                        fldprivate = .Name & "->Vertraulich"
                        fldResponsible = .Name & "->Verantwortlich"
                End Select

                Dim pr As ParserRequest = sessionDatabase.Parser.CreateRequest("1", braraVio.Interop.DbServer.OrgDbCreateRequestEnum.orgDbCreateDefaultReq)
                ' Evaluated per record, this expression yields the record's OID; the Sum groups by
                ' it, and each group value is read back below as the OID to find.
                Dim strOid As String = "RecordOID(""" & .Name & """)"

                Dim strCalcField As String

                ' The filter keeps a record whose span overlaps the requested range: it lies
                ' inside the range, ends inside it, starts inside it, or covers it. Both
                ' bounds are compared as OLE date numbers including the time of day, so a
                ' bound of day 45000 at 18:00 is compared as 45000.75.
                strCalcField = String.Empty
                ' Milliseconds are dropped, so a start at 9:05:30.900 is compared as
                ' DateTimeSerial(year, month, day, 9, 5, 30).
                Dim strStart As String = "DateToDouble(DateTimeSerial(" & startDate.Value.Year & "," & startDate.Value.Month & "," & startDate.Value.Day & "," & startDate.Value.Hour & "," & startDate.Value.Minute & "," & startDate.Value.Second & "))"
                Dim strEnd As String = "DateToDouble(DateTimeSerial(" & enddate.Value.Year & "," & enddate.Value.Month & "," & enddate.Value.Day & "," & enddate.Value.Hour & "," & enddate.Value.Minute & "," & enddate.Value.Second & "))"

                'start
                strCalcField = strCalcField + "((DateToDouble(" & fldStartTime & ") >= " & strStart & " And DateToDouble(" & fldEndTime & ") <= " & strEnd & ")"
                'end
                strCalcField = strCalcField + " OR " + "(" & strStart & " >= DateToDouble(" & fldStartTime & ") And DateToDouble(" & fldEndTime & ") <= " & strEnd & " And DateToDouble(" & fldEndTime & ") >= " & strStart & ")"
                'enclose start , end
                strCalcField = strCalcField + " OR " + "(DateToDouble(" & fldStartTime & ") >= " & strStart & " And DateToDouble(" & fldStartTime & ") <= " & strEnd & " And DateToDouble(" & fldEndTime & ") >= " & strEnd & ")"
                'enclose end, end
                strCalcField = strCalcField + " OR " + "(" & strStart & " >= DateToDouble(" & fldStartTime & ") And DateToDouble(" & fldEndTime & ") >= " & strEnd & ")"

                ' This parenthesis closes the group of four OR clauses, so a user filter appended
                ' next is ANDed with the whole date condition rather than with the last clause
                ' only.
                strCalcField = strCalcField + ")"

                Dim currentCount As Int32 = 0

                ' For users "A" and "B" the filter gains: AND (Table->Responsible = "A" OR
                ' Table->Responsible = "B"). currentCount only decides whether " OR " goes before
                ' a name. A Nothing or empty list adds nothing.
                If users IsNot Nothing AndAlso users.Count > 0 Then
                    strCalcField = strCalcField + " AND ("
                    For Each user As String In users
                        If currentCount > 0 Then
                            strCalcField = strCalcField + " OR "
                        End If

                        strCalcField = strCalcField + fldResponsible + " = """ & user & """"

                        currentCount += 1
                    Next

                    strCalcField = strCalcField + ")"
                End If

                Dim prOid As ParserRequest = sessionDatabase.Parser.CreateRequest(strOid, braraVio.Interop.DbServer.OrgDbCreateRequestEnum.orgDbCreateDefaultReq)
                Dim prStrCalcField As ParserRequest = sessionDatabase.Parser.CreateRequest(strCalcField, braraVio.Interop.DbServer.OrgDbCreateRequestEnum.orgDbCreateDefaultReq)

                ' The constant request "1", the OID request and the filter request are passed to
                ' Sum with orgDbSumDetail, and the result is cast to a SumResult array.
                Dim sumResults As SumResult() = CType(tbl.Sum(pr, prOid, prStrCalcField, braraVio.Interop.DbServer.OrgDbSumEnum.orgDbSumDetail), SumResult())

                ' Element 0 is never treated as a record, so a result with one element or none
                ' gives no entries.
                If sumResults.Count <= 1 Then
                    Return
                End If

                For counter = 1 To sumResults.Count - 1
                    Dim groupOid As String = sumResults(counter).Group.ToString

                    ' A group whose OID cannot be found again is skipped silently.
                    If tbl.FindOid(groupOid, DbServer.OrgDbNavEnum.orgDbNavAllRecs) Then
                        Dim entry As New Entry(.RecordOid)
                        WriteDefaultValues(entry, tbl)
                        ' Every entry from this path gets Associated True and Confidential False,
                        ' whatever the record holds. All entries from one table share the same
                        ' Definition object.
                        entry.Associated = True
                        entry.Confidential = False
                        entry.Definition = calDef
                        result.Add(entry)
                    End If
                Next
            End With
        Catch ex As Exception
            ' Rethrows unchanged; logging happens in GetEntries.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads the table's current record, so the caller must first position it with FindOid. A field
    ''' value that cannot be cast to the target type raises an exception that reaches the caller.
    ''' </summary>
    Private Sub WriteDefaultValues(ByRef entry As Entry, ByVal tbl As DbServer.Table)
        Try
            With tbl
                Select Case tbl.Name
                    Case "OSTM_Tasks"
                        entry.Type = "Aufgabe"
                        entry.TableName = .Name
                        entry.StartDate = CType(.Fields("StartDate").Value, DateTime)
                        entry.EndDate = CType(.Fields("EndDate").Value, DateTime)
                        entry.Subject = CType(.Fields("Subject").Value, String)
                        ' UserName and Responsible both come from the Responsible field.
                        entry.UserName = CType(.Fields("Responsible").Value, String)
                        entry.Creator = CType(.Fields("AngelegtDurch").Value, String)
                        entry.Responsible = CType(.Fields("Responsible").Value, String)
                        entry.Memo = CType(.Fields("Description").Value, String)
                        ' Keeps every entry's duration zero or positive: a start of 10:00 with an
                        ' end of 9:00 becomes 10:00 to 10:00. The same clamp is applied to the
                        ' other tables below.
                        If entry.EndDate < entry.StartDate Then
                            entry.EndDate = entry.StartDate
                        End If
                    Case Else
                        entry.Type = CType(.Fields("Typ").Value, String)
                        entry.Done = CType(.Fields("Erledigt").Value, Boolean)
                        entry.TableName = .Name
                        entry.StartDate = CType(.Fields("Datum").Value, DateTime)
                        entry.EndDate = CType(.Fields("DatumBis").Value, DateTime)
                        entry.Subject = CType(.Fields("Betreff").Value, String)
                        entry.UserName = CType(.Fields("Verantwortlich").Value, String)
                        entry.Inbound = CType(.Fields("Eingang").Value, Boolean)
                        entry.Done = CType(.Fields("Erledigt").Value, Boolean)
                        entry.Creator = CType(.Fields("Absender").Value, String)
                        entry.Responsible = CType(.Fields("Verantwortlich").Value, String)
                        entry.Memo = CType(.Fields("Memo").Value, String)
                        If entry.EndDate < entry.StartDate Then
                            entry.EndDate = entry.StartDate
                        End If
                End Select
            End With
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Finds the record with entry.TableName and entry.RecordOid, both set when the entry was read,
    ''' so the entry must come from GetEntry or GetEntries.
    ''' </summary>
    Sub UpdateEntry(ByVal database As Database, ByRef entry As Entry)
        Dim sessionDatabase As DbServer.Database = Nothing

        Try
            Try
                If database Is Nothing Then
                    Throw New NullReferenceException("database is nothing")
                End If

                sessionDatabase = database.NewSession

                Dim tbl As DbServer.Table = sessionDatabase.Tables(entry.TableName)

                With tbl
                    If Not .FindOid(entry.RecordOid, DbServer.OrgDbNavEnum.orgDbNavCurRecs) Then
                        Throw New Exception(String.Format("record with oid {0} not found", entry.RecordOid))
                    End If

                    'update fields 
                    ' The field names written here are the ones read by WriteDefaultValues
                    ' for the same table.
                    Select Case .Name
                        ' For OSTM_Tasks, Type and Done are not written back, and for either
                        ' branch Creator and Inbound are not written back, so changes to those
                        ' entry values are lost on update.
                        Case "OSTM_Tasks"
                            .Fields("Subject").Value = entry.Subject
                            .Fields("StartDate").Value = entry.StartDate
                            .Fields("EndDate").Value = entry.EndDate
                            .Fields("Description").Value = entry.Memo
                            .Fields("Responsible").Value = entry.Responsible
                        Case Else
                            .Fields("Betreff").Value = entry.Subject
                            .Fields("Datum").Value = entry.StartDate
                            .Fields("DatumBis").Value = entry.EndDate
                            .Fields("Memo").Value = entry.Memo
                            .Fields("Typ").Value = entry.Type
                            .Fields("Erledigt").Value = entry.Done
                            .Fields("Verantwortlich").Value = entry.Responsible
                    End Select

                    ' Writes the changed values of the current record; nothing is saved until this
                    ' call succeeds.
                    .Write(DbServer.OrgDbNavEnum.orgDbNavCurRecs)
                End With

            Catch ex As Exception
                If _logger.IsErrorEnabled Then
                    _logger.Error("Exception in UpdateEntry", ex)
                End If
                Throw ex
            End Try
        Finally
            If Not sessionDatabase Is Nothing Then
                sessionDatabase.Close()
                sessionDatabase = Nothing
            End If
        End Try
    End Sub

    Sub InsertEntry(ByVal database As Database, ByRef entry As Entry)
        Throw New NotImplementedException("todo")
    End Sub

    Sub DeleteEntry(ByVal database As Database, ByVal entry As Entry)
        Throw New NotImplementedException("todo")
    End Sub

End Class
