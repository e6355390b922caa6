' Keeps call records in a local OLE DB database table named Protocol and loads them back.
' WriteRecords walks a collection of TheCall objects and, from each call's flags, runs an INSERT,
' DELETE or UPDATE built by the private query builders. ReadRecords selects rows, optionally only
' for one user name, and turns each row into a TheCall through GetRecordAsObject before adding it
' to the caller's collection. Both open their own connection to the file from GetLocalDbPath. Both
' return False when that file is missing or when any step throws, and errors are reported through
' ErrorAction.
#Region " Imports "
Imports System.Reflection.MethodBase

Imports System.Data.OleDb

#End Region

<System.Runtime.InteropServices.ComVisible(False)> Friend Class clsProtocolDbLocal

#Region " Modulkonstanten "
    Private Const gcMod As String = "clsProtocolDbLocal"
    ''' <summary>
    ''' The database file path is appended directly after this prefix to form the full connection
    ''' string.
    ''' </summary>
    Private Const mConnectionInit As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source="
    Private Const mSelectQuery As String = "SELECT * FROM Protocol;"
#End Region

#Region " Private functions "
    ''' <summary>
    ''' Doubles each single quote so the text can sit inside a SQL string literal, so O'Brien
    ''' becomes O''Brien; only text columns pass through here.
    ''' </summary>
    Private Function SqlText(ByVal sValue As String) As String

        Return Replace(sValue, "'", "''")

    End Function

    ''' <summary>
    ''' Builds one INSERT whose value order must match the column list; Id is not written here.
    ''' </summary>
    Private Function InsertQueryString(ByVal oCall As TheCall) As String

        Dim tmpErgString As String
        ' Left at the default Date. The connected duration is stored as this base plus the span,
        ' so a 90 second call becomes base + 00:01:30. Only the time part reaches the database,
        ' which stores it on its own base day; GetRecordAsObject subtracts that base day.
        Dim tmpDbDateString As Date

        ' BeginTime goes through CStr, so it uses the current culture's format. Charges uses the
        ' invariant culture, so 1.5 is written as 1.5 and not 1,5. Booleans become bare 1 or 0,
        ' and State is written as a bare number.
        tmpErgString = "INSERT INTO Protocol " & _
                        "(BeginTime, CallerName, Charges, ChargeUnits, ConnectedTime, ExternalPhoneNo, Inbound, InternalName, InternalPhoneNo, NoteBody, NoteTitle, " & _
                        "Outbound, State, UserName, WasConnected, ImageIndex, IsSaved) " & _
                        "VALUES (" & _
                            "'" & CStr(oCall.EX_BeginTime) & "'," & _
                            "'" & SqlText(oCall.EX_CallerName) & "'," & _
                            Convert.ToString(oCall.EX_Charges, System.Globalization.CultureInfo.InvariantCulture) & "," & _
                            "'" & SqlText(oCall.EX_ChargeUnits) & "'," & _
                            "'" & CStr(tmpDbDateString + oCall.EX_ConnectedTime) & "'," & _
                            "'" & SqlText(oCall.EX_ExternalPhoneNo) & "'," & _
                            BooleanSQLString(oCall.EX_Inbound) & "," & _
                            "'" & SqlText(oCall.EX_InternalName) & "'," & _
                            "'" & SqlText(oCall.EX_InternalPhoneNo) & "'," & _
                            "'" & SqlText(oCall.EX_NoteBody) & "'," & _
                            "'" & SqlText(oCall.EX_NoteTitle) & "'," & _
                            BooleanSQLString(oCall.EX_Outbound) & "," & _
                            CStr(oCall.EX_State) & "," & _
                            "'" & SqlText(oCall.EX_User) & "'," & _
                            BooleanSQLString(oCall.EX_WasConnected) & "," & _
                            "'" & SqlText(oCall.EX_IconIndex) & "'," & _
                            BooleanSQLString(oCall.EX_IsSaved) & _
                        ")"

        Return tmpErgString

    End Function

    ''' <summary>
    ''' Writes the same columns as the insert to the row whose Id is EX_LocalDbIndex. That value is
    ''' appended unquoted, so it must be the numeric Id text that GetRecordAsObject stored.
    ''' </summary>
    Private Function UpdateQueryString(ByVal oCall As TheCall) As String

        Dim tmpErgString As String
        ' Same default Date base as the insert, so the connected duration is stored the same way
        ' on both paths.
        Dim tmpDbDateString As Date

        tmpErgString = "UPDATE Protocol SET " & _
                            "BeginTime='" & CStr(oCall.EX_BeginTime) & "'," & _
                            "CallerName='" & SqlText(oCall.EX_CallerName) & "'," & _
                            "Charges=" & Convert.ToDouble(oCall.EX_Charges).ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & _
                            "ChargeUnits='" & SqlText(oCall.EX_ChargeUnits) & "'," & _
                            "ConnectedTime='" & CStr(tmpDbDateString + oCall.EX_ConnectedTime) & "'," & _
                            "ExternalPhoneNo='" & SqlText(oCall.EX_ExternalPhoneNo) & "'," & _
                            "Inbound=" & BooleanSQLString(oCall.EX_Inbound) & "," & _
                            "InternalName='" & SqlText(oCall.EX_InternalName) & "'," & _
                            "InternalPhoneNo='" & SqlText(oCall.EX_InternalPhoneNo) & "'," & _
                            "NoteBody='" & SqlText(oCall.EX_NoteBody) & "'," & _
                            "NoteTitle='" & SqlText(oCall.EX_NoteTitle) & "'," & _
                            "Outbound=" & BooleanSQLString(oCall.EX_Outbound) & "," & _
                            "State=" & CStr(oCall.EX_State) & "," & _
                            "UserName='" & SqlText(oCall.EX_User) & "'," & _
                            "WasConnected=" & BooleanSQLString(oCall.EX_WasConnected) & "," & _
                            "ImageIndex='" & SqlText(oCall.EX_IconIndex) & "'," & _
                            "IsSaved=" & BooleanSQLString(oCall.EX_IsSaved) & _
                        " WHERE Id=" & oCall.EX_LocalDbIndex

        Return tmpErgString

    End Function

    ''' <summary>
    ''' Deletes the single row whose Id is EX_LocalDbIndex, appended unquoted as in the update.
    ''' </summary>
    Private Function RemoveQueryString(ByVal oCall As TheCall) As String

        Dim tmpErgString As String

        tmpErgString = "DELETE FROM Protocol WHERE id=" & oCall.EX_LocalDbIndex

        Return tmpErgString

    End Function

    ''' <summary>
    ''' Turns the flag into 1 or 0 for use as a bare SQL literal; both branches overwrite the
    ''' initial value.
    ''' </summary>
    Private Function BooleanSQLString(ByVal bValue As Boolean) As Integer

        Dim tmpErg As Integer = 1

        If bValue = True Then tmpErg = 1 Else tmpErg = 0
        Return tmpErg

    End Function
#End Region

#Region " Interface functions "
    ''' <summary>
    ''' Runs each statement separately with no transaction. If one fails, the earlier ones stay
    ''' applied and the method returns False.
    ''' </summary>
    Friend Function WriteRecords(ByVal oCollection As Collection) As Boolean
        Try

#Region " Dim "
            Dim oCall As TheCall
            Dim sCurrentConnectionString As String
            Dim sDbPath As String
            Dim oEnumerator As IEnumerator
            Dim oConnection As OleDbConnection
            Dim coCommand As OleDbCommand
#End Region

            sDbPath = GetLocalDbPath()
            ' Dir gives an empty string for a file that does not exist, so a missing database
            ' returns False before any connection is made.
            If Dir(sDbPath) = "" Then Return False
            sCurrentConnectionString = mConnectionInit & sDbPath
            oConnection = New OleDbConnection(sCurrentConnectionString)
            coCommand = New OleDbCommand
            coCommand.Connection = oConnection


            ' One open connection is shared by every statement in the loop.
            oConnection.Open()

            Try
                oEnumerator = oCollection.GetEnumerator

                While oEnumerator.MoveNext
                    oCall = CType(oEnumerator.Current, TheCall)

                    ' Insert wins only when the call is not also marked for removal. A call
                    ' flagged for both insert and remove with an empty EX_LocalDbIndex matches no
                    ' branch and writes nothing. Update is reached only when neither of the first
                    ' two cases applies.
                    If oCall.EX_SqlInsert = True And oCall.EX_SqlRemove = False Then
                        coCommand.CommandText = InsertQueryString(oCall)
                        coCommand.ExecuteNonQuery()
                    Else
                        If oCall.EX_SqlRemove = True And oCall.EX_LocalDbIndex <> "" Then
                            coCommand.CommandText = (RemoveQueryString(oCall))
                            coCommand.ExecuteNonQuery()
                        Else
                            If oCall.EX_SqlUpdate = True And oCall.EX_LocalDbIndex <> "" Then
                                coCommand.CommandText = (UpdateQueryString(oCall))
                                coCommand.ExecuteNonQuery()
                            End If
                        End If
                    End If

                End While

            Finally
                ' Releases the enumerator and the connection even when a statement throws.
                If TypeOf oEnumerator Is IDisposable Then
                    TryCast(oEnumerator, IDisposable).Dispose()
                End If
                oConnection.Close()
            End Try

            Return True
        Catch ex As Exception
            ' Reports the exception and turns it into a False result instead of rethrowing.
            ErrorAction(GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads columns by position, so it depends on Protocol's column order: 0 Id, then the insert's
    ''' column list from BeginTime at 1 to IsSaved at 17. The typed getters throw on a null value,
    ''' which makes ReadRecords return False.
    ''' </summary>
    Private Function GetRecordAsObject(ByVal oReader As OleDbDataReader) As TheCall

        Dim oCall As New TheCall
        Dim sKey As String

        ' Each loaded call gets a new key from GetProtocolListKey with a P_ prefix, used as both
        ' its list key and its list view key.
        sKey = "P_" & GetProtocolListKey()
        oCall.EX_ProtocolListKey = sKey
        oCall.EX_ListViewKey = sKey
        oCall.EX_BeginTime = oReader.GetDateTime(1)
        ' OLE Automation day zero is the base day for a stored time-only value. A stored 00:01:30
        ' reads back as base plus 90 seconds, so subtracting gives a 90 second span.
        Dim dumDate As Date = Date.FromOADate(0)
        ' Inverse of the write side: subtracting the database's base day turns the stored value
        ' back into the connected duration.
        oCall.EX_ConnectedTime = oReader.GetDateTime(5) - dumDate
        oCall.EX_ExternalPhoneNo = oReader.GetString(6)
        oCall.EX_Inbound = oReader.GetBoolean(7)
        oCall.EX_Outbound = oReader.GetBoolean(12)
        oCall.EX_State = oReader.GetInt32(13)
        oCall.EX_WasConnected = oReader.GetBoolean(15)
        oCall.EX_IconIndex = oReader.GetString(16)
        oCall.EX_CallerName = oReader.GetString(2)
        ' Charges comes back as Decimal, while the write side formats it through Double or the
        ' invariant culture.
        oCall.EX_Charges = oReader.GetDecimal(3)
        oCall.EX_ChargeUnits = oReader.GetString(4)
        oCall.EX_InternalName = oReader.GetString(8)
        oCall.EX_InternalPhoneNo = oReader.GetString(9)
        oCall.EX_NoteBody = oReader.GetString(10)
        oCall.EX_NoteTitle = oReader.GetString(11)
        oCall.EX_User = oReader.GetString(14)
        oCall.EX_PhoneKey = "RM"
        ' The Id is kept as text because UpdateQueryString and RemoveQueryString append it to
        ' their WHERE clauses.
        oCall.EX_LocalDbIndex = CStr(oReader.GetValue(0))
        oCall.EX_IsSaved = oReader.GetBoolean(17)

        Return oCall

    End Function

    ''' <summary>
    ''' Adds to the caller's collection without clearing it first. An empty sUsername loads every
    ''' user's rows.
    ''' </summary>
    Friend Function ReadRecords(ByRef oCollection As Collection, ByVal sUsername As String) As Boolean
        '   Liste der aktuellen Anrufe mit OLE-Datenbank synchronisieren
        '   TheCall ListView gets the protocol data
        Dim oConnection As OleDbConnection = Nothing
        Dim reader As OleDbDataReader = Nothing
        Try
            Dim sCurrentConnectionString As String
            Dim sDbPath As String
            Dim coCommand As OleDbCommand
            Dim oCall As TheCall

            sDbPath = GetLocalDbPath()
            If Dir(sDbPath) = "" Then Return False
            sCurrentConnectionString = mConnectionInit & sDbPath
            oConnection = New OleDbConnection(sCurrentConnectionString)
            coCommand = New OleDbCommand
            coCommand.Connection = oConnection


            oConnection.Open()


            ' The default query takes all rows with Id at or above zero, in Id order.
            coCommand.CommandText = "SELECT * FROM Protocol WHERE Id >= 0" & " ORDER BY Id"
            If sUsername <> "" Then
                ' OLE DB matches ? placeholders by position, so only the order of the added
                ' parameters matters, not the name @UserName.
                coCommand.CommandText = "SELECT * FROM Protocol WHERE " & _
                        "((([Protocol].[Id])>=0) AND " & _
                        "(([Protocol].[UserName])=?)) ORDER BY Id"
                coCommand.Parameters.AddWithValue("@UserName", sUsername)
            End If
            reader = coCommand.ExecuteReader

            Do While reader.Read
                'only Hits
                If reader.HasRows Then
                    oCall = Me.GetRecordAsObject(reader)
                    ' Collection.Add throws on a key that is already present. That ends the read
                    ' with False, and the records added before it stay in the collection.
                    oCollection.Add(oCall, oCall.EX_ProtocolListKey)
                End If
            Loop

            Return True
        Catch ex As Exception
            ErrorAction(GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            Return False
        Finally
            ' Closes the reader before its connection. Either can still be Nothing if the failure
            ' came before it was created.
            If reader IsNot Nothing Then reader.Close()
            If oConnection IsNot Nothing Then oConnection.Close()
        End Try
    End Function
#End Region

End Class
