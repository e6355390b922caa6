' Builds a RecordLink for the current record of a table from four parts: the ID field value, the
' table name, the table's display name and a readable description. For a sub-record, the
' description walks master relations up to the top master table and puts that table's label in
' front of the record's own label. A label comes from the table's ItemName property, then its
' Title, then its Name. The expression part comes from the ItemExpression property evaluated by
' the parser, and otherwise from the ID. Failures are logged and wrapped in ApplicationException.
Imports braraVio.AddOns.TaskManager.Model
Imports log4net
Imports braraVio.Interop.DbServer

Public Class TableRecordLinkCreator
    Private Shared _logger As ILog = LogManager.GetLogger(GetType(TableRecordLinkCreator))

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Every value is taken from the record the table is positioned on, so the caller must position
    ''' it first.
    ''' </summary>
    Public Function Create(ByVal tbl As Table) As RecordLink
        If _logger.IsDebugEnabled Then
            _logger.Debug("Entry TableRecordLinkCreator.Create()")
        End If

        Try
            Dim id As String = tbl.Fields("ID").Value.ToString()
            Dim oubjecType As String = tbl.Name
            Dim objectName As String = tbl.DisplayName(OrgDbDisplayNameEnum.dbOnlyName)
            Dim recordDescription As String = Me.RecordDescription(tbl)
            Dim link As RecordLink = New RecordLink(id, oubjecType, recordDescription, objectName)

            If _logger.IsDebugEnabled Then
                _logger.Debug("created new record link")
            End If

            Return link
        Catch e As Exception
            _logger.Error("Create record link exception", e)
            Throw New ApplicationException("Fehler beim erstellen Datensatz Verknüpfung", e)
        End Try
    End Function

    Public Function RecordDescription(ByVal tbl As Table) As String
        If _logger.IsDebugEnabled Then
            _logger.Debug("Entry RecordDescription")
        End If
        Dim result As String = ""
        Try
            Dim itemName As String
            Dim itemExpression As String
            ' if record is a subrecord add master data
            If tbl.MasterRelations.Count > 0 Then

                ' GetMasterTable returns the top-most master, not the direct parent, so a
                ' sub-sub-record is prefixed with the root table.
                Dim masterTable As Table = GetMasterTable(tbl)
                itemName = GetTablePropertyValue(masterTable, "ItemName")
                If String.IsNullOrEmpty(itemName) Then
                    itemName = masterTable.Title
                End If
                If String.IsNullOrEmpty(itemName) Then
                    itemName = masterTable.Name
                End If
                itemExpression = GetTablePropertyExpression(masterTable, "ItemExpression")
                If Not String.IsNullOrEmpty(itemExpression) Then
                    itemExpression = ": " & itemExpression & ", "
                ElseIf Not String.IsNullOrEmpty(itemName) Then
                    ' Worked example: a master labelled Customer with no expression and ID 7 gives
                    ' "Customer: ID:7, "; a child labelled Order whose expression evaluates to
                    ' A-12 then gives "Customer: ID:7, Order: A-12".
                    itemExpression = ": ID:" & masterTable.Fields("ID").Value & ", "
                End If
                result = itemName & itemExpression
            End If

            itemName = GetTablePropertyValue(tbl, "ItemName")
            If String.IsNullOrEmpty(itemName) Then
                itemName = tbl.Title
            End If
            If String.IsNullOrEmpty(itemName) Then
                itemName = tbl.Name
            End If
            itemExpression = GetTablePropertyExpression(tbl, "ItemExpression")
            If Not String.IsNullOrEmpty(itemExpression) Then
                itemExpression = ": " & itemExpression
            Else
                ' Without an expression the record's own ID is used, so the result always ends
                ' with either the evaluated expression or the ID.
                itemExpression = ": ID:" & tbl.Fields("ID").Value
            End If

            If _logger.IsDebugEnabled Then
                _logger.Debug("created new record description")
            End If

            Return result & itemName & itemExpression
        Catch e As Exception
            _logger.Error("Create record description exception", e)
            Throw New ApplicationException("Create record description exception", e)
        End Try
    End Function

    Private Function GetMasterTable(ByVal dbTable As Table) As Table
        If _logger.IsDebugEnabled Then
            _logger.Debug("Entry GetMasterTable(table).")
        End If
        Try
            ' The walk always follows the first relation and ends at a table with no master
            ' relations.
            While dbTable.MasterRelations.Count > 0
                dbTable = dbTable.MasterRelations(0).MasterTable
            End While
        Catch e As Exception
            _logger.Error("GetMasterTable exception", e)
            Throw New ApplicationException("Cannot get master table", e)
        End Try
        Return dbTable
    End Function

    Private Function GetTablePropertyValue(ByVal dbTable As Table, ByVal propertyName As String) As String
        If _logger.IsDebugEnabled Then
            _logger.Debug("Entry GetTablePropertyValue(table).")
        End If
        Try
            ' Any failure, such as a missing property or a Nothing value, yields "" so the caller
            ' falls back to Title and then Name.
            Return dbTable.Properties(propertyName).Value.ToString()
        Catch
            Return ""
        End Try
    End Function

    Private Function GetTablePropertyExpression(ByVal dbTable As Table, ByVal propertyName As String) As String
        If _logger.IsDebugEnabled Then
            _logger.Debug("Entry GetTablePropertyExpression(table, propertyName).")
        End If
        Try
            ' The property text is parsed as an expression through the parser reached via
            ' Parent.Parent, evaluated against the table and trimmed; any failure yields "" so the
            ' ID fallback applies.
            Return dbTable.Parent.Parent.Parser.CreateRequest(dbTable.Properties(propertyName).Value.ToString()).Evaluate().ToString().Trim()
        Catch
            Return ""
        End Try
    End Function
End Class
