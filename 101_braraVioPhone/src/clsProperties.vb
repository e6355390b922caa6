' Converts between an in-memory Collection of configuration records, keyed by name, and the text
' blocks that myApp.oDatabase stores for each property type and table. The save functions pick
' records by name prefix or by numbered keys, join each pair with "[=]" or each set of fields with
' "[->]", put one entry per line, and hand the text to WriteProperties. The read functions fetch
' the text with ReadProperties, split it back into records and add them through AddConfigRecord,
' which replaces any record that has the same key. Numbered keys such as SaveTable_n,
' SaveRecord_n.m and IncomingDef_n are scanned from 0 and the scan stops at the first missing
' number, so a gap hides every later entry. Each function returns True unless it catches an
' exception and reports it through ErrorAction; the table save also returns False when its nested
' table-settings save fails.
Option Explicit On
Imports braraVio.Constants
Imports braraVio.Routines
Imports braraVio.Phone.modMain
<System.Runtime.InteropServices.ComVisible(False)> Friend Class clsProperties

    Const gcMod As String = "clsProperties"

    ''' <summary>
    ''' Selects which stored block ReadProperties and WriteProperties address. In this class, user,
    ''' database and incoming-call settings are always passed an empty table name, while the search,
    ''' save record, table settings and master form blocks are always passed a table name.
    ''' </summary>
    Friend Enum PropertyTypeEnum
        PROP_USERSETTINGS
        PROP_TABLESETTINGS
        PROP_DATABASESETTINGS
        PROP_TABLESEARCH
        PROP_SAVERECORD
        PROP_DBINCOMING
        PROP_MASTERFORM
    End Enum


    ''' <summary>
    ''' Only records whose name before the first dot is PELDEVEX_UserSettings are written, and the
    ''' prefix is dropped. For example, name "PELDEVEX_UserSettings.Font" with value "Arial" becomes
    ''' the line "Font[=]Arial". UserPropertiesRead adds the prefix back.
    ''' </summary>
    Friend Function UserPropertiesSave( _
            ByVal cConfiguration As Collection) As Boolean

        ' saves the user application settings to the ORA_PELDEVEX table.

        Dim cValue As clsConfiguration.rConfigurationRecord
        Dim aParts() As String
        Dim sProperties As String

        UserPropertiesSave = True
        Try
            sProperties = ""
            For Each cValue In cConfiguration
                ' A name without a dot gives a one-element array, which never matches the prefix.
                ' A name with two or more dots keeps only the second part, so
                ' "PELDEVEX_UserSettings.A.B" is stored as "A".
                aParts = Split(cValue.sName, ".")
                If aParts(0) = "PELDEVEX_UserSettings" Then
                    sProperties = sProperties & aParts(1) & "[=]" & cValue.sValue & vbNewLine
                End If
            Next cValue
            ' The block is written even when no record matched, so an empty string is passed in
            ' that case.
            myApp.oDatabase.WriteProperties(sProperties, "", PropertyTypeEnum.PROP_USERSETTINGS)
        Catch ex As Exception
            Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
            UserPropertiesSave = False
        End Try

    End Function

    ''' <summary>
    ''' Builds the same text as the single-collection overload from both collections, with A's lines
    ''' first. If both collections hold the same setting, both lines are written. On reading,
    ''' AddConfigRecord keeps the later line, which is B's value.
    ''' </summary>
    Friend Function UserPropertiesSave( _
            ByVal cConfigurationA As Collection, ByVal cConfigurationB As Collection) As Boolean

        ' saves the user application settings to the ORA_PELDEVEX table.

        Dim cValue As clsConfiguration.rConfigurationRecord
        Dim aParts() As String
        Dim sProperties As String

        UserPropertiesSave = True
        Try
            sProperties = ""
            For Each cValue In cConfigurationA
                aParts = Split(cValue.sName, ".")
                If aParts(0) = "PELDEVEX_UserSettings" Then
                    sProperties = sProperties & aParts(1) & "[=]" & cValue.sValue & vbNewLine
                End If
            Next cValue
            For Each cValue In cConfigurationB
                aParts = Split(cValue.sName, ".")
                If aParts(0) = "PELDEVEX_UserSettings" Then
                    sProperties = sProperties & aParts(1) & "[=]" & cValue.sValue & vbNewLine
                End If
            Next cValue
            myApp.oDatabase.WriteProperties(sProperties, "", PropertyTypeEnum.PROP_USERSETTINGS)
        Catch ex As Exception
            Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
            UserPropertiesSave = False
        End Try

    End Function

    ''' <summary>
    ''' Scans SearchRecord_0, SearchRecord_1 and so on. Each value has four tab-delimited fields:
    ''' table, two field values and a tag. Only records for sTable are stored, as
    ''' "field1[-&gt;]field2[-&gt;]n", where n is the tag text after its first underscore. For
    ''' example, "CUST&lt;tab&gt;Name&lt;tab&gt;Label&lt;tab&gt;SR_3" becomes
    ''' "Name[-&gt;]Label[-&gt;]3".
    ''' </summary>
    Friend Function TableSearchPropertiesSave( _
            ByVal cConfiguration As Collection, _
            ByVal sTable As String) As Boolean

        ' save serach fields information in the ORA_PELDEVEX table for table sTable.

        Dim nIndex As Long
        Dim sTableProperties As String
        Dim vParts() As String
        Dim vParts2() As String

        TableSearchPropertiesSave = True
        Try
            ' With no table name, nothing is written and the result stays True.
            If sTable = "" Then
                Exit Function
            End If

            nIndex = 0
            sTableProperties = ""
            ' Records for other tables, or with the wrong field count, are skipped but do not end
            ' the loop. Only a missing key ends it.
            While cConfiguration.Contains("SearchRecord_" & nIndex)
                vParts = Split(CType(cConfiguration.Item("SearchRecord_" & nIndex), clsConfiguration.rConfigurationRecord).sValue, csTabDelim)
                If vParts.Length = 4 Then
                    If vParts(0) = sTable Then
                        ' If the tag has no underscore, vParts2(1) does not exist. The exception
                        ' goes to the Catch, the function returns False, and nothing is written.
                        vParts2 = Split(vParts(3), "_")
                        sTableProperties = sTableProperties & vParts(1) & "[->]" & vParts(2) & "[->]" & vParts2(1) & vbNewLine
                    End If
                End If
                nIndex = nIndex + 1
            End While
            myApp.oDatabase.WriteProperties(sTableProperties, sTable, PropertyTypeEnum.PROP_TABLESEARCH)
        Catch ex As Exception
            Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
            TableSearchPropertiesSave = False
        End Try

    End Function

    ''' <summary>
    ''' Writes an empty block of the save record, table settings and master form types for each
    ''' non-empty name in aTables. Empty names are skipped.
    ''' </summary>
    Private Function TableSaveRecordPropertiesClear(ByVal aTables() As String) As Boolean

        ' remove any related save record, input master form and table settings from the ORA_PELDEVEX table.

        Dim sTable As String

        TableSaveRecordPropertiesClear = True
        Try
            For Each sTable In aTables
                If sTable <> "" Then
                    myApp.oDatabase.WriteProperties("", sTable, PropertyTypeEnum.PROP_SAVERECORD)
                    myApp.oDatabase.WriteProperties("", sTable, PropertyTypeEnum.PROP_TABLESETTINGS)
                    myApp.oDatabase.WriteProperties("", sTable, PropertyTypeEnum.PROP_MASTERFORM)
                End If
            Next
        Catch ex As Exception
            Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
            TableSaveRecordPropertiesClear = False
        End Try

    End Function

    ''' <summary>
    ''' Clears the stored data for every table in aTables first. It then writes save-record and
    ''' master-form lines for each SaveTable_n in the collection, and finally writes the table
    ''' settings. Because of the clearing step, a table in aTables that has no SaveTable_n entry is
    ''' left with empty blocks.
    ''' </summary>
    Friend Function TableSaveRecordPropertiesSave( _
            ByVal cConfiguration As Collection, _
            ByVal aTables() As String) As Boolean

        ' save table specific save record fields, input master form and table settings to the ORA_PELDEVEX table.

        Dim nIndexTables As Long
        Dim nIndexInput As Long
        Dim sTableProperties As String
        Dim sTable As String
        Dim vParts() As String

        TableSaveRecordPropertiesSave = True
        Try

            ' remove any existing table settings and associated save record and input master form information.
            Call TableSaveRecordPropertiesClear(aTables)

            ' add any table settings and associated save record and input master form information to database.
            nIndexTables = 0
            ' For table n, the inner loops read SaveRecord_n.0, SaveRecord_n.1 and so on, then
            ' InputRecord_n.m in the same way. Each loop stops at the first missing m. For
            ' example, SaveRecord_0.0 = "a<tab>b" adds the line "a[->]b" to the block for the
            ' table named by SaveTable_0.
            While cConfiguration.Contains("SaveTable_" & nIndexTables)
                sTable = ""
                sTableProperties = ""
                nIndexInput = 0
                sTable = CType(cConfiguration.Item("SaveTable_" & nIndexTables), clsConfiguration.rConfigurationRecord).sValue
                While cConfiguration.Contains("SaveRecord_" & nIndexTables & "." & nIndexInput)
                    vParts = Split(CType(cConfiguration.Item("SaveRecord_" & nIndexTables & "." & nIndexInput), clsConfiguration.rConfigurationRecord).sValue, csTabDelim)
                    ' Values without exactly two tab-delimited fields are left out, but the index
                    ' still advances, so later entries are still read.
                    If vParts.Length = 2 Then
                        sTableProperties = sTableProperties & vParts(0) & "[->]" & vParts(1) & vbNewLine
                    End If
                    nIndexInput = nIndexInput + 1
                End While
                ' The save-record block is written even when it is empty.
                myApp.oDatabase.WriteProperties(sTableProperties, sTable, PropertyTypeEnum.PROP_SAVERECORD)
                ' Both the text and the index are reset here; otherwise the save-record lines
                ' would also end up in the master form block.
                sTableProperties = ""
                nIndexInput = 0
                While cConfiguration.Contains("InputRecord_" & nIndexTables & "." & nIndexInput)
                    vParts = Split(CType(cConfiguration.Item("InputRecord_" & nIndexTables & "." & nIndexInput), clsConfiguration.rConfigurationRecord).sValue, csTabDelim)
                    If vParts.Length = 2 Then
                        sTableProperties = sTableProperties & vParts(0) & "[->]" & vParts(1) & vbNewLine
                    End If
                    nIndexInput = nIndexInput + 1
                End While
                myApp.oDatabase.WriteProperties(sTableProperties, sTable, PropertyTypeEnum.PROP_MASTERFORM)
                nIndexTables = nIndexTables + 1
            End While

            ' add any table settings to database.
            If Not TablePropertiesSave(cConfiguration) Then
                ' A failure here only changes the result. The save-record and master-form blocks
                ' written above are not undone.
                TableSaveRecordPropertiesSave = False
            End If
        Catch ex As Exception
            Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
            TableSaveRecordPropertiesSave = False
        End Try

    End Function

    ''' <summary>
    ''' For each SaveTable_n, up to four optional keys are mapped to fixed stored names.
    ''' SaveTable_n_DisplayFlag maps to PELDEVEX_DisplayRecordFlag, _DisplayExp to
    ''' PELDEVEX_PrintDisplay, _DisplayRecMax to PELDEVEX_MaxDisplayRecords, and _MasterTable to
    ''' PELDEVEX_MasterTable. TablePropertiesRead reverses this mapping.
    ''' </summary>
    Private Function TablePropertiesSave( _
            ByVal cConfiguration As Collection) As Boolean

        ' save the table settings to the ORA_PELDEVEX table.

        Dim nIndex As Long
        Dim sTableProperties As String
        Dim sTable As String

        TablePropertiesSave = True
        Try
            nIndex = 0
            While cConfiguration.Contains("SaveTable_" & nIndex)
                sTable = ""
                sTableProperties = ""
                sTable = CType(cConfiguration.Item("SaveTable_" & nIndex), clsConfiguration.rConfigurationRecord).sValue
                If cConfiguration.Contains("SaveTable_" & nIndex & "_DisplayFlag") Then
                    sTableProperties = sTableProperties & "PELDEVEX_DisplayRecordFlag[=]" & CType(cConfiguration.Item("SaveTable_" & nIndex & "_DisplayFlag"), clsConfiguration.rConfigurationRecord).sValue & vbNewLine
                End If
                If cConfiguration.Contains("SaveTable_" & nIndex & "_DisplayExp") Then
                    sTableProperties = sTableProperties & "PELDEVEX_PrintDisplay[=]" & CType(cConfiguration.Item("SaveTable_" & nIndex & "_DisplayExp"), clsConfiguration.rConfigurationRecord).sValue & vbNewLine
                End If
                If cConfiguration.Contains("SaveTable_" & nIndex & "_DisplayRecMax") Then
                    sTableProperties = sTableProperties & "PELDEVEX_MaxDisplayRecords[=]" & CType(cConfiguration.Item("SaveTable_" & nIndex & "_DisplayRecMax"), clsConfiguration.rConfigurationRecord).sValue & vbNewLine
                End If
                If cConfiguration.Contains("SaveTable_" & nIndex & "_MasterTable") Then
                    sTableProperties = sTableProperties & "PELDEVEX_MasterTable[=]" & CType(cConfiguration.Item("SaveTable_" & nIndex & "_MasterTable"), clsConfiguration.rConfigurationRecord).sValue & vbNewLine
                End If
                ' Written even when none of the four keys exist, so the table then gets an empty
                ' settings block.
                myApp.oDatabase.WriteProperties(sTableProperties, sTable, PropertyTypeEnum.PROP_TABLESETTINGS)
                nIndex = nIndex + 1
            End While
        Catch ex As Exception
            Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
            TablePropertiesSave = False
        End Try

    End Function

    ''' <summary>
    ''' Works like UserPropertiesSave, but selects the PELDEVEX_DatabaseSettings prefix and writes
    ''' the database settings block.
    ''' </summary>
    Friend Function DbPropertiesSave( _
            ByVal cConfiguration As Collection) As Boolean

        ' saves the database settings to the ORA_PELDEVEX table.

        Dim cValue As clsConfiguration.rConfigurationRecord
        Dim aParts() As String
        Dim sProperties As String

        DbPropertiesSave = True
        Try
            sProperties = ""
            For Each cValue In cConfiguration
                aParts = Split(cValue.sName, ".")
                If aParts(0) = "PELDEVEX_DatabaseSettings" Then
                    sProperties = sProperties & aParts(1) & "[=]" & cValue.sValue & vbNewLine
                End If
            Next cValue
            myApp.oDatabase.WriteProperties(sProperties, "", PropertyTypeEnum.PROP_DATABASESETTINGS)
        Catch ex As Exception
            Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
            DbPropertiesSave = False
        End Try

    End Function

    ''' <summary>
    ''' Uses sName as the collection key. Any record with that key is removed first, because
    ''' Collection.Add raises an error on a duplicate key. This makes the last value read win, and
    ''' the replaced record moves to the end of the collection. Errors are only reported, not
    ''' returned.
    ''' </summary>
    Private Sub AddConfigRecord(ByRef cConfiguration As Collection, ByVal sName As String, ByVal sValue As String)

        Dim rConfigurationRecord As clsConfiguration.rConfigurationRecord

        Try
            rConfigurationRecord.sName = sName
            rConfigurationRecord.sValue = sValue
            If cConfiguration.Contains(rConfigurationRecord.sName) Then
                cConfiguration.Remove(rConfigurationRecord.sName)
            End If
            cConfiguration.Add(rConfigurationRecord, rConfigurationRecord.sName)
        Catch ex As Exception
            Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Merges the stored user settings into the existing collection. Settings that are not stored
    ''' are left untouched. The line "Font[=]Arial" becomes the key "PELDEVEX_UserSettings.Font"
    ''' with the value "Arial".
    ''' </summary>
    Friend Function UserPropertiesRead(ByRef cConfiguration As Collection) As Boolean

        ' reads the user application settings from the table designated for settings.

        Dim aValueParts() As String
        Dim sProperties, sPropertyLine As String

        UserPropertiesRead = True
        Try
            sProperties = ""
            sPropertyLine = ""

            Call myApp.oDatabase.ReadProperties(sProperties, "", PropertyTypeEnum.PROP_USERSETTINGS)
            For Each sPropertyLine In Split(sProperties, vbNewLine)
                ' The vbNewLine after the last entry produces an empty final element, which is
                ' skipped here.
                If sPropertyLine <> "" Then
                    aValueParts = Split(sPropertyLine, "[=]")
                    ' A line whose value itself contains "[=]" splits into more than two parts and
                    ' is not added.
                    If aValueParts.Length = 2 Then
                        Call AddConfigRecord(cConfiguration, "PELDEVEX_UserSettings." & aValueParts(0), aValueParts(1))
                    End If
                End If
            Next
        Catch ex As Exception
            Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
            UserPropertiesRead = False
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds the four-field value that TableSearchPropertiesSave takes apart.
    ''' "Name[-&gt;]Label[-&gt;]3" becomes key SearchRecord_3 with value
    ''' "CUST&lt;tab&gt;Name&lt;tab&gt;Label&lt;tab&gt;SR_3". The key number comes from the stored
    ''' line, not from the line's position, so stored numbers that skip one leave a gap that stops
    ''' the next save scan.
    ''' </summary>
    Friend Function TableSearchPropertiesRead( _
            ByRef cConfiguration As Collection, _
            ByVal sTable As String) As Boolean

        ' reads the search field settings for table sTable from the tables designated for settings.

        Dim aValueParts() As String
        Dim sProperties As String
        Dim sPropertyLine As String

        TableSearchPropertiesRead = True
        Try
            sProperties = ""
            Call myApp.oDatabase.ReadProperties(sProperties, sTable, PropertyTypeEnum.PROP_TABLESEARCH)

            If sProperties <> "" Then
                For Each sPropertyLine In Split(sProperties, vbNewLine)
                    ' The empty element after the last line splits into one part and fails the
                    ' length check.
                    aValueParts = Split(sPropertyLine, "[->]")
                    If aValueParts.Length = 3 Then
                        Call AddConfigRecord(cConfiguration, "SearchRecord_" & aValueParts(2), sTable & csTabDelim & aValueParts(0) & csTabDelim & aValueParts(1) & csTabDelim & "SR_" & aValueParts(2))
                    End If
                Next sPropertyLine
            End If
        Catch ex As Exception
            Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
            TableSearchPropertiesRead = False
        End Try

    End Function

    ''' <summary>
    ''' nIndex must be the number the caller gave this table in SaveTable_n, so the settings keys
    ''' attach to the right table. Stored names other than the four known ones are ignored.
    ''' </summary>
    Private Function TablePropertiesRead( _
            ByRef cConfiguration As Collection, _
            ByVal sTable As String, _
            ByVal nIndex As Long) As Boolean

        ' reads the table settings for table sTable from the tables designated for settings.

        Dim aValueParts() As String
        Dim sProperties As String
        Dim sPropertyLine As String

        TablePropertiesRead = True
        Try
            sProperties = ""
            Call myApp.oDatabase.ReadProperties(sProperties, sTable, PropertyTypeEnum.PROP_TABLESETTINGS)

            If sProperties <> "" Then
                For Each sPropertyLine In Split(sProperties, vbNewLine)
                    aValueParts = Split(sPropertyLine, "[=]")
                    If aValueParts.Length = 2 Then
                        Select Case aValueParts(0)
                            Case "PELDEVEX_DisplayRecordFlag"
                                Call AddConfigRecord(cConfiguration, "SaveTable_" & nIndex & "_DisplayFlag", aValueParts(1))
                            Case "PELDEVEX_PrintDisplay"
                                Call AddConfigRecord(cConfiguration, "SaveTable_" & nIndex & "_DisplayExp", aValueParts(1))
                            Case "PELDEVEX_MaxDisplayRecords"
                                Call AddConfigRecord(cConfiguration, "SaveTable_" & nIndex & "_DisplayRecMax", aValueParts(1))
                            Case "PELDEVEX_MasterTable"
                                Call AddConfigRecord(cConfiguration, "SaveTable_" & nIndex & "_MasterTable", aValueParts(1))
                        End Select
                    End If
                Next sPropertyLine
            End If
        Catch ex As Exception
            Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
            TablePropertiesRead = False
        End Try

    End Function

    ''' <summary>
    ''' A table gets the next SaveTable number only when its save-record block is not empty. Tables
    ''' without one use no number, so SaveTable numbering stays consecutive. For example, with
    ''' aTables = {A, B, C} where only B has no block, A becomes SaveTable_0 and C becomes
    ''' SaveTable_1. Master form and table settings are read only for tables that received a number.
    ''' </summary>
    Friend Function TableSaveRecordPropertiesRead( _
            ByRef cConfiguration As Collection, _
            ByVal aTables() As String) As Boolean

        ' read table specific save record fields, input master form and table settings from the ORA_PELDEVEX table.

        Dim vValueParts() As String
        Dim nIndexTables, nIndexInput As Long
        Dim sProperties, sPropertyLine, sTable As String

        TableSaveRecordPropertiesRead = True
        Try
            nIndexTables = 0
            For Each sTable In aTables
                sProperties = ""
                Call myApp.oDatabase.ReadProperties(sProperties, sTable, PropertyTypeEnum.PROP_SAVERECORD)
                If sProperties <> "" Then
                    Call AddConfigRecord(cConfiguration, "SaveTable_" & nIndexTables, sTable)
                    nIndexInput = 0
                    For Each sPropertyLine In Split(sProperties, vbNewLine)
                        vValueParts = Split(sPropertyLine, "[->]")
                        If vValueParts.Length = 2 Then
                            Call AddConfigRecord(cConfiguration, "SaveRecord_" & nIndexTables & "." & nIndexInput, vValueParts(0) & csTabDelim & vValueParts(1))
                        End If
                        ' The index advances for every line, including the empty trailing line and
                        ' skipped malformed lines. A malformed line in the middle therefore leaves
                        ' a gap, and the save loop stops at it. Keys already in the collection
                        ' with higher numbers are not removed.
                        nIndexInput = nIndexInput + 1
                    Next sPropertyLine

                    sProperties = ""
                    Call myApp.oDatabase.ReadProperties(sProperties, sTable, PropertyTypeEnum.PROP_MASTERFORM)
                    If sProperties <> "" Then
                        nIndexInput = 0
                        For Each sPropertyLine In Split(sProperties, vbNewLine)
                            vValueParts = Split(sPropertyLine, "[->]")
                            If vValueParts.Length = 2 Then
                                Call AddConfigRecord(cConfiguration, "InputRecord_" & nIndexTables & "." & nIndexInput, vValueParts(0) & csTabDelim & vValueParts(1))
                            End If
                            nIndexInput = nIndexInput + 1
                        Next sPropertyLine
                    End If

                    ' Called before the increment, so the settings keys use this table's number.
                    ' The result is ignored here because TablePropertiesRead reports its own
                    ' errors.
                    Call TablePropertiesRead(cConfiguration, sTable, nIndexTables)
                    nIndexTables = nIndexTables + 1
                End If
            Next sTable
        Catch ex As Exception
            Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
            TableSaveRecordPropertiesRead = False
        End Try

    End Function

    ''' <summary>
    ''' The counterpart of DbPropertiesSave: it puts the PELDEVEX_DatabaseSettings prefix back on
    ''' each stored name.
    ''' </summary>
    Friend Function DbPropertiesRead(ByRef cConfiguration As Collection) As Boolean

        ' reads the database settings from the table designated for settings.

        Dim aValueParts() As String
        Dim sProperties As String
        Dim sPropertyLine As String

        DbPropertiesRead = True
        Try
            sProperties = ""
            sPropertyLine = ""

            Call myApp.oDatabase.ReadProperties(sProperties, "", PropertyTypeEnum.PROP_DATABASESETTINGS)
            For Each sPropertyLine In Split(sProperties, vbNewLine)
                If sPropertyLine <> "" Then
                    aValueParts = Split(sPropertyLine, "[=]")
                    If aValueParts.Length = 2 Then
                        Call AddConfigRecord(cConfiguration, "PELDEVEX_DatabaseSettings." & aValueParts(0), aValueParts(1))
                    End If
                End If
            Next
        Catch ex As Exception
            Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
            DbPropertiesRead = False
        End Try

    End Function

    ''' <summary>
    ''' Each IncomingDef_n value has three tab-delimited fields, stored in the order second, third,
    ''' first. For example, "X&lt;tab&gt;Y&lt;tab&gt;Z" is stored as "Y[-&gt;]Z[-&gt;]X". Values
    ''' with another field count are skipped without ending the scan.
    ''' </summary>
    Friend Function DbIncomingPropertiesSave(ByVal cConfiguration As Collection) As Boolean

        ' save automatic incoming phone call definitions to the ORA_PELDEVEX table.

        Dim nIndex As Long
        Dim sProperties As String
        Dim vParts() As String

        DbIncomingPropertiesSave = True
        Try
            nIndex = 0
            sProperties = ""
            While cConfiguration.Contains("IncomingDef_" & nIndex)
                vParts = Split(CType(cConfiguration.Item("IncomingDef_" & nIndex), clsConfiguration.rConfigurationRecord).sValue, csTabDelim)
                If vParts.Length = 3 Then
                    sProperties = sProperties & vParts(1) & "[->]" & vParts(2) & "[->]" & vParts(0) & vbNewLine
                End If
                nIndex = nIndex + 1
            End While
            myApp.oDatabase.WriteProperties(sProperties, "", PropertyTypeEnum.PROP_DBINCOMING)
        Catch ex As Exception
            Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
            DbIncomingPropertiesSave = False
        End Try

    End Function

    ''' <summary>
    ''' Puts the fields back in their original order, so "Y[-&gt;]Z[-&gt;]X" becomes
    ''' "X&lt;tab&gt;Y&lt;tab&gt;Z".
    ''' </summary>
    Friend Function DbIncomingPropertiesRead(ByRef cConfiguration As Collection) As Boolean

        ' read automatic incomoing phone call defintions from the ORA_PELDEVEX table.

        Dim nIndex As Long
        Dim sProperties As String
        Dim vParts() As String

        DbIncomingPropertiesRead = True
        nIndex = 0
        Try
            sProperties = ""
            Call myApp.oDatabase.ReadProperties(sProperties, "", PropertyTypeEnum.PROP_DBINCOMING)

            If sProperties <> "" Then
                For Each sPropertyLine As String In Split(sProperties, vbNewLine)
                    vParts = Split(sPropertyLine, "[->]")
                    If vParts.Length = 3 Then
                        Call AddConfigRecord(cConfiguration, "IncomingDef_" & nIndex, vParts(2) & csTabDelim & vParts(0) & csTabDelim & vParts(1))
                        ' The index advances only for accepted lines, so the IncomingDef numbers
                        ' are consecutive from 0 even when the stored text holds empty or
                        ' malformed lines.
                        nIndex = nIndex + 1
                    End If
                Next sPropertyLine
            End If
        Catch ex As Exception
            Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message)
            DbIncomingPropertiesRead = False
        End Try

    End Function

End Class
