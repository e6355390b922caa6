' Manages the database sessions the phone program works with and the lookups built on them:
' opening or deriving a session, listing tables, fields and indexes in WinForms controls,
' resolving phone numbers to contact names, saving call records, and keeping settings as user,
' table or database properties. It holds two sessions. mDatabase is this class's own session for
' lookups, schema and parsing. mDatabaseOrgDataSession is the caller's session handed to InitDB;
' it receives saved calls and is moved to found contacts. One of InitDB, Open, OpenDatabase or
' OpenDatabaseOrReturn must succeed first, each passing IsDbVersionOK, and many other methods then
' check IsDb and return an empty result when it fails. SearchProcedure searches through
' SearchNameLoop, and both it and SearchContact use GetSearchFormat and SearchNameStep with search
' rules from myApp.oConfiguration, while failures are reported through ErrorAction and turned into
' False, Nothing, 0 or an empty string.
Option Strict Off
Option Explicit On

Imports braraVio.Interop.DbServer
Imports System.Windows.Forms
Imports System.IO
Imports System.Runtime.InteropServices
''' <summary>
''' ComVisible(False) keeps this Friend class out of any COM type library the assembly exports, even
''' though it works entirely with COM interop types.
''' </summary>
<ComVisible(False)> Friend Class clsDbSql

    Private Const gcMod As String = "clsDbSql"
    Private Const bLogMe As Boolean = False

    ''' <summary>
    ''' When True, LoadResultToList first moves this class's own copy of the master table to its
    ''' first record, before it reads the position of the caller's session.
    ''' </summary>
    Friend bStartLocal As Boolean = False
    Friend bTestAdmin As Boolean = False
    ''' <summary>
    ''' When True, each phone lookup made by SearchProcedure is written with its result through
    ''' WriteSearchLog; when False, SearchProcedure does not even build the log text.
    ''' </summary>
    Friend bLogSearch As Boolean = False

    ''' <summary>
    ''' Major and minor thresholds for IsDbVersionOK; a server whose version is at or below these
    ''' passes only if the database's first license carries featurecode.
    ''' </summary>
    Private Const ver1digit As String = "4"
    Private Const ver2digit As String = "0"
    Private Const featurecode As String = "OP41"

    ''' <summary>
    ''' Own session used for lookups, schema listings, expression parsing and AddRecord; every open
    ''' call replaces it, and a failed open, a failed version check or Close sets it to Nothing.
    ''' </summary>
    Private WithEvents mDatabase As Database
    ''' <summary>
    ''' Session passed into InitDB; SaveRecord inserts into it, LoadResultToList reads its current
    ''' records, and SearchNameStep moves it to a found contact. Only InitDB sets it, and Close
    ''' leaves it as it is.
    ''' </summary>
    Private WithEvents mDatabaseOrgDataSession As Database
    ''' <summary>
    ''' Used only by Open, together with ADMIN; OpenDatabase and OpenDatabaseOrReturn take the file
    ''' and credentials from their caller.
    ''' </summary>
    Private Const DBPATH As String = "C:\orgDB\braraVioCRM\braraVioCRM-Standard.odb"
    Private Const ADMIN As String = "ADMIN"
    Private Const ADMINPWD As String = ""

    ''' <summary>
    ''' Starts True, so IsVersionOk reports True until IsDbVersionOK has run once; afterwards it
    ''' holds the result of the latest check.
    ''' </summary>
    Private mIsVersionOk As Boolean = True
    Private Sub LogMe(ByVal sMessage As String)
        ' INTERNAL LOG NOT ENABLED
    End Sub
    Private Sub LogSearch(ByVal sMessage As String)
        If bLogSearch Then WriteSearchLog("SEARCH " & sMessage)
    End Sub
    ''' <summary>
    ''' Builds this class's own session from a session the caller already holds. The caller's
    ''' session is checked by IsDbVersionOK, kept as mDatabaseOrgDataSession, and a new session is
    ''' derived from it through a fresh Server: with the caller's permanent-admin open flag the new
    ''' session is made with default options and admin rights are recorded, otherwise with
    ''' ORGDBNEWSESSION_NONE and no admin rights. Success also needs IsDb, so read and write access.
    ''' A Nothing argument skips the version check and then ends in the catch, returning False.
    ''' </summary>
    Friend Function InitDB(ByVal _oDatabase As Database) As Boolean
        Try
            Dim bRet As Boolean = False
            If Not _oDatabase Is Nothing Then
                If Not IsDbVersionOK(_oDatabase) Then
                    ' mDatabase is cleared although it has not yet been replaced, so a rejected
                    ' server also drops any session opened earlier.
                    mDatabase = Nothing
                    Return False
                End If
            End If
            ' Stored before the new session is created, so even when the later steps fail,
            ' GetDbOrgDataSession still returns the caller's session.
            mDatabaseOrgDataSession = _oDatabase
            Dim oServer As Object = New Server
            ' Admin rights are recorded only here; Open also uses the permanent-admin flag but
            ' leaves _dbHasAdminRights as it was.
            If _oDatabase.OpenOptions.HasFlag(OrgDbOpenEnum.ORGDBOPEN_PERMANENTADMIN) Then
                mDatabase = oServer.NewDatabaseSession(_oDatabase)
                _dbHasAdminRights = True
            Else
                mDatabase = oServer.NewDatabaseSession(_oDatabase, OrgDbNewSessionEnum.ORGDBNEWSESSION_NONE)
                _dbHasAdminRights = False
            End If
            ' If the derived session cannot both read and write, it is dropped, so every later
            ' IsDb check fails and the dependent methods return their empty results.
            If IsDb() Then
                bRet = True
            Else
                bRet = False
                mDatabase = Nothing
            End If
            InitDB = bRet
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            InitDB = False
            mDatabase = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Opens the fixed DBPATH as ADMIN with the permanent-admin flag combined with an extra numeric
    ''' option, version-checks it and shows a message box with the outcome. It leaves
    ''' mDatabaseOrgDataSession untouched, so GetDbOrgDataSession falls back to this session only
    ''' when InitDB never stored one.
    ''' </summary>
    Friend Function Open() As Boolean
        Try
            Dim bRet As Boolean
            ' Dropping the old reference before creating the new Database means that if
            ' construction or Open throws, mDatabase is Nothing (the catch clears it as well), and
            ' IsDb reports no database instead of the previous one.
            mDatabase = Nothing
            mDatabase = New Database
            mDatabase.Open(DBPATH, ADMIN, ADMINPWD, OrgDbOpenEnum.ORGDBOPEN_PERMANENTADMIN Or CType(16, OrgDbOpenEnum))
            If Not mDatabase Is Nothing Then
                If Not IsDbVersionOK(mDatabase) Then
                    mDatabase = Nothing
                    Return False
                End If
            End If
            If Not mDatabase Is Nothing Then bRet = True
            If bRet Then
                MsgBox("Open db OK")
            Else
                MsgBox("Open db NO OK")
            End If
            Open = bRet
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            Open = False
            mDatabase = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Opens a file named by the caller with no special open options; True only when the file
    ''' opened and the version check passed. The admin flag and the caller's session are not
    ''' changed.
    ''' </summary>
    Friend Function OpenDatabase(ByVal sFileName As String, ByVal sUserName As String, ByVal sPassword As String) As Boolean
        Try
            Dim bRet As Boolean
            mDatabase = Nothing
            mDatabase = New Database
            mDatabase.Open(sFileName, sUserName, sPassword, OrgDbOpenEnum.ORGDBOPEN_NONE)
            If Not mDatabase Is Nothing Then
                If Not IsDbVersionOK(mDatabase) Then
                    mDatabase = Nothing
                    Return False
                End If
            End If
            If Not mDatabase Is Nothing Then bRet = True
            OpenDatabase = bRet
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            OpenDatabase = False
            mDatabase = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns an error code instead of a Boolean: 0 on success, ORGDBERR_FILEOPEN when the server
    ''' version or feature check fails, and on an exception the Err.Number set by the catch,
    ''' converted to the enum. A caller can thus tell a rejected server from a failed open.
    ''' </summary>
    Friend Function OpenDatabaseOrReturn(ByVal sFileName As String, ByVal sUserName As String, ByVal sPassword As String) As OrgDbErrorEnum
        Dim ErrNo As Integer
        Try
            mDatabase = Nothing
            mDatabase = New Database
            mDatabase.Open(sFileName, sUserName, sPassword, OrgDbOpenEnum.ORGDBOPEN_NONE)
            If Not mDatabase Is Nothing Then
                If Not IsDbVersionOK(mDatabase) Then
                    mDatabase = Nothing
                    Return OrgDbErrorEnum.ORGDBERR_FILEOPEN
                End If
            End If
            ErrNo = 0
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            ' In a VB Catch block the Err object is filled from the caught exception, so this
            ' carries that failure's number back to the caller.
            ErrNo = Err.Number
            mDatabase = Nothing
        End Try
        OpenDatabaseOrReturn = ErrNo
    End Function
    ''' <summary>
    ''' The gate that most methods here check first: True only when mDatabase exists and reports
    ''' both CanRead and CanWrite, so a read-only session counts as no database.
    ''' </summary>
    Friend Function IsDb() As Boolean
        Try
            Dim bRet As Boolean
            bRet = False
            If Not mDatabase Is Nothing Then
                If mDatabase.CanRead And mDatabase.CanWrite Then
                    bRet = True
                Else
                    bRet = False
                End If
            End If
            IsDb = bRet
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            IsDb = False
        End Try
    End Function
    ''' <summary>
    ''' Returns the own session as it stands: Nothing before any open, after a failed open and after
    ''' Close.
    ''' </summary>
    Friend Function GetDB() As Database
        Dim oRet As Database = Nothing
        Try
            oRet = mDatabase
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
        Return oRet
    End Function
    ''' <summary>
    ''' Returns the caller's session stored by InitDB when there is one, otherwise the own session;
    ''' searches use it so a found record can be shown in the caller's session. Before any open both
    ''' are Nothing and so is the result.
    ''' </summary>
    Friend Function GetDbOrgDataSession() As Database
        Dim oRet As Database = Nothing
        Try
            oRet = (IIf(Not mDatabaseOrgDataSession Is Nothing, mDatabaseOrgDataSession, mDatabase))
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
        Return oRet
    End Function
    ''' <summary>
    ''' Only releases this class's reference; mDatabaseOrgDataSession and the admin flag keep their
    ''' values, so GetDbOrgDataSession can still return the caller's session afterwards.
    ''' </summary>
    Friend Function Close() As Boolean
        Dim bRet As Boolean = True
        Try
            mDatabase = Nothing
            bRet = True
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            mDatabase = Nothing
            bRet = False
        End Try
        Close = bRet
    End Function

    ''' <summary>
    ''' Set only by InitDB from the open flags of the caller's session; SearchNameLoop reads it
    ''' through IsDbAdmin.
    ''' </summary>
    Private _dbHasAdminRights As Boolean
    Friend Function IsDbAdmin() As Boolean
        IsDbAdmin = _dbHasAdminRights
    End Function
    ''' <summary>
    ''' Refills the combo box with every table name of the own session and selects the one named
    ''' defName. lSelect keeps the index that Items.Add returned for the match; with no match it
    ''' stays 0 and the first table is selected. Without a database or with a Nothing combo it
    ''' returns False and leaves the combo as it was.
    ''' </summary>
    Friend Function LoadTablesToCombo(ByRef cb As ComboBox, ByVal defName As String) As Boolean
        Try
            Dim bRet As Boolean
            Dim itm As Table
            Dim lSelect As Integer = 0
            bRet = False
            If IsDb() Then
                If Not cb Is Nothing Then
                    cb.Items.Clear()
                    For Each itm In mDatabase.Tables
                        If itm.Name = defName Then
                            lSelect = cb.Items.Add(itm.Name)
                        Else
                            cb.Items.Add(itm.Name)
                        End If
                    Next
                    If lSelect < 0 Or lSelect > cb.Items.Count Then lSelect = 0
                    cb.SelectedIndex = lSelect
                    bRet = True
                End If
            End If
            itm = Nothing
            LoadTablesToCombo = bRet
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            LoadTablesToCombo = False
        End Try
    End Function
    ''' <summary>
    ''' Replaces the caller's array with the table names in session order. Example with tables A, B
    ''' and C: tb grows from one slot to four as A, B and C fill slots 0 to 2, and the final ReDim
    ''' leaves three. With no tables the final ReDim gives tb(-1), an empty array. Without a
    ''' database tb is left unchanged and False is returned.
    ''' </summary>
    Friend Function LoadTablesToTable(ByRef tb As String()) As Boolean
        Try
            Dim bRet As Boolean
            Dim itm As Table
            bRet = False
            If IsDb() Then
                ' Each name fills the current last slot before the array grows by one, and the
                ' spare last slot is cut off after the loop.
                ReDim tb(0)
                For Each itm In mDatabase.Tables
                    tb(UBound(tb)) = itm.Name
                    ReDim Preserve tb(tb.Length)
                Next
                ReDim Preserve tb(UBound(tb) - 1)
                bRet = True
            End If
            itm = Nothing
            LoadTablesToTable = bRet
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            LoadTablesToTable = False
        End Try
    End Function
    ''' <summary>
    ''' Works like LoadTablesToCombo but leaves out every table whose name equals an entry of
    ''' aFilter; a Nothing filter leaves out nothing.
    ''' </summary>
    Friend Function LoadFilterTablesToCombo(ByRef cb As ComboBox, ByVal defName As String, ByVal aFilter As String()) As Boolean
        Try
            Dim bRet As Boolean
            Dim itm As Table
            Dim lSelect As Integer = 0
            Dim bFound As Boolean
            bRet = False
            If IsDb() Then
                If Not cb Is Nothing Then
                    cb.Items.Clear()
                    For Each itm In mDatabase.Tables
                        bFound = False
                        If Not aFilter Is Nothing Then
                            ' The whole filter is scanned for each table, and bFound is reset per
                            ' table, so a match hides only that one table.
                            For Each sFilter As String In aFilter
                                If sFilter = itm.Name Then bFound = True
                            Next
                        End If
                        If Not bFound Then
                            If itm.Name = defName Then
                                lSelect = cb.Items.Add(itm.Name)
                            Else
                                cb.Items.Add(itm.Name)
                            End If
                        End If
                    Next
                    If lSelect < 0 Or lSelect > cb.Items.Count Then lSelect = 0
                    cb.SelectedIndex = lSelect
                    bRet = True
                End If
            End If
            itm = Nothing
            LoadFilterTablesToCombo = bRet
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            LoadFilterTablesToCombo = False
        End Try
    End Function
    ''' <summary>
    ''' Lists the fields of the named table of the own session and selects the one called field,
    ''' falling back to the first field when none matches.
    ''' </summary>
    Friend Function LoadFieldsToCombo(ByRef cb As ComboBox, ByVal table As String, ByVal field As String) As Boolean
        Try
            Dim bRet As Boolean
            Dim tbl As Table
            Dim fld As Field
            Dim lSelect As Integer = 0
            bRet = False
            If IsDb() Then
                If Not cb Is Nothing Then
                    cb.Items.Clear()
                    tbl = mDatabase.Tables(table)
                    For Each fld In tbl.Fields
                        If fld.Name = field Then
                            lSelect = cb.Items.Add(fld.Name)
                        Else
                            cb.Items.Add(fld.Name)
                        End If
                    Next
                    If lSelect < 0 Or lSelect > cb.Items.Count Then lSelect = 0
                    cb.SelectedIndex = lSelect
                    bRet = True
                End If
            End If
            tbl = Nothing
            fld = Nothing
            LoadFieldsToCombo = bRet
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            LoadFieldsToCombo = False
        End Try
    End Function
    ''' <summary>
    ''' Same pattern over the named table's indexes, selecting the index called Key; index names of
    ''' this kind are what SearchNameStep passes to SetActiveIndex.
    ''' </summary>
    Friend Function LoadKeysToCombo(ByRef cb As ComboBox, ByVal table As String, ByVal Key As String) As Boolean
        Try
            Dim bRet As Boolean
            Dim tbl As Table
            Dim idx As Index
            Dim lSelect As Integer = 0
            bRet = False
            If IsDb() Then
                If Not cb Is Nothing Then
                    cb.Items.Clear()
                    tbl = mDatabase.Tables(table)
                    For Each idx In tbl.Indexes
                        If idx.Name = Key Then
                            lSelect = cb.Items.Add(idx.Name)
                        Else
                            cb.Items.Add(idx.Name)
                        End If
                    Next
                    If lSelect < 0 Or lSelect > cb.Items.Count Then lSelect = 0
                    cb.SelectedIndex = lSelect
                    bRet = True
                End If
            End If
            tbl = Nothing
            idx = Nothing
            LoadKeysToCombo = bRet
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            LoadKeysToCombo = False
        End Try
    End Function
    ''' <summary>
    ''' Looks the table up on the own session by name; Nothing without a database or on error.
    ''' </summary>
    Friend Function GetTable(ByVal sTableName As String) As Table
        Dim tbl As Table
        Try
            tbl = Nothing
            If IsDb() Then
                tbl = mDatabase.Tables(sTableName)
            End If
            GetTable = tbl
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            GetTable = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the table's Title rather than its Name; an empty string without a database or on
    ''' error.
    ''' </summary>
    Friend Function GetTableTitle(ByVal sTableName As String) As String
        Dim sRet As String
        Try
            sRet = ""
            If IsDb() Then
                sRet = mDatabase.Tables(sTableName).Title
            End If
            GetTableTitle = sRet
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            GetTableTitle = ""
        End Try
    End Function

    ''' <summary>
    ''' Resolves the caller name for one active call and hands it to the active-call list. Params
    ''' must hold a clsActiveCalls.sSearchParams; when its bFlag is set the method returns at once
    ''' and ChangeName is not called. Lookups run in order and stop at the first non-empty name: for
    ''' manually dialled outgoing calls two reshaped variants of the number, then the number as
    ''' given, then the number after myApp.CompleteNumber. A variant equal to the raw number is not
    ''' searched, which avoids repeating the same database lookups.
    ''' </summary>
    Friend Sub SearchProcedure(ByVal Params As Object)
        Dim sNameFound As String
        Dim sCallerCut As String
        Dim sPhoneNum As clsActiveCalls.sSearchParams
        Dim bShow As Boolean
        Try
            ' The Object is converted to the structure implicitly under Option Strict Off; a
            ' Params of any other type throws here and ends in the catch without calling
            ' ChangeName.
            sPhoneNum = Params
            bShow = sPhoneNum.bFlag
            If bShow Then Exit Sub
            sNameFound = ""
            ' The two variants differ only in the flag pair passed to GetNumber_ModifyString,
            ' (True, False) first and (False, True) second, and each is clipped with the same
            ' options; the second is tried only when the first gave no name.
            If sPhoneNum.bOutgoing AndAlso sPhoneNum.bManual Then
                sCallerCut = GetNumber_ModifyString(sPhoneNum.sPhoneNum, True, False) '1
                sCallerCut = GetNumber_ClipFromString(sCallerCut, True, False)
                If sPhoneNum.sPhoneNum <> sCallerCut Then sNameFound = SearchNameLoop(sCallerCut, False) '1
                If sNameFound = "" Then
                    sCallerCut = GetNumber_ModifyString(sPhoneNum.sPhoneNum, False, True) '2
                    sCallerCut = GetNumber_ClipFromString(sCallerCut, True, False)
                    If sPhoneNum.sPhoneNum <> sCallerCut Then sNameFound = SearchNameLoop(sCallerCut, False) '2
                End If
            End If
            If sNameFound = "" Then
                sNameFound = SearchNameLoop(sPhoneNum.sPhoneNum, False)
            End If
            ' CompleteNumber is tried last, after the raw number; if it returns the number
            ' unchanged, no extra search is made.
            If sNameFound = "" Then
                sCallerCut = myApp.CompleteNumber(sPhoneNum.sPhoneNum)
                If sPhoneNum.sPhoneNum <> sCallerCut Then sNameFound = SearchNameLoop(sCallerCut, False)
            End If
            If bLogSearch Then LogSearch(" For: """ & sPhoneNum.sPhoneNum & """ Result: """ & sNameFound & """")
            ' An empty result is passed on too, so ChangeName always receives the outcome. Nothing
            ' is changed while myApp.mSymeMex is set.
            If Not myApp.mSymeMex Then myApp.oActiveCalls.ChangeName(sPhoneNum.sActiveListKey, sNameFound)
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    ''' <summary>
    ''' Single-pass search: normalises the number without cutting digits, tries each configured
    ''' search rule in order against GetDbOrgDataSession and returns the first name found. Unlike
    ''' SearchNameLoop it skips the IsDb check, the direct-dial list and partial matches on
    ''' shortened numbers; _bShow is passed on, so a hit also moves the caller's session to the
    ''' record.
    ''' </summary>
    Friend Function SearchContact(ByVal _sNumber As String, ByVal _bShow As Boolean) As String
        Dim sName As String = String.Empty
        Dim data As clsConfiguration.rSearchRecord
        Dim col As New Collection
        Dim sPhoneNum As String
        Dim _db As Database
        Dim i As Long = 0
        Try
            col = myApp.oConfiguration.GetSearchRules()
            sPhoneNum = GetSearchFormat(_sNumber, i)
            _db = GetDbOrgDataSession()
            For Each oitem As Object In col
                data = oitem
                sName = SearchNameStep(_db, data, sPhoneNum, _bShow)
                If sName <> String.Empty Then Exit For
            Next
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
        Return sName
    End Function
    ''' <summary>
    ''' Looks up a name in three stages. First, unless bShow is set or the configured direct-dial
    ''' property name is empty, the number is compared with each user's direct-dial public property,
    ''' and an exact match gives the user's full name. Numbers no longer than the internal length
    ''' stop there. Otherwise each search rule is tried with the full normalised number; if none
    ''' matches and the normalised number is longer than six characters, one to four trailing digits
    ''' are cut in turn, and a name found that way is prefixed "(?) " to mark it as uncertain.
    ''' </summary>
    Friend Function SearchNameLoop(ByVal phoneNumber As String, ByVal bShow As Boolean) As String
        Dim data As clsConfiguration.rSearchRecord
        Dim col As New Collection
        Dim sTmp As String = ""
        Dim sTmpName As String
        Dim sRet As String
        Dim sName As String
        Dim i As Long
        Dim sName2 As String
        Dim _db As Database
        Dim colInternalNum As New Collection
        Dim dataInternal As rInternalNumRecord
        Try
            sRet = ""
            sName = ""
            If IsDb() Then
                ' lenNum is the longest number treated as internal: with a value of 3, a call from
                ' 201 never reaches the search rules and can only be found in the direct-dial
                ' list.
                Dim lenNum As Integer = CInt(myApp.oConfiguration.GetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_LenInternalNum", CStr(3)))
                sTmpName = myApp.oConfiguration.GetConfigValueC("PELDEVEX_DatabaseSettings.PELDEVEX_DirectDial", "Durchwahl")
                If sTmpName <> "" And Not bShow Then
                    LoadUserPublicPropertyToCollection(colInternalNum, sTmpName)
                    If colInternalNum.Count > 0 Then
                        For Each itm As Object In colInternalNum
                            dataInternal = itm
                            If dataInternal.sNumber = phoneNumber Then
                                sName = dataInternal.sName
                                sRet = sName
                                Exit For
                            End If
                        Next
                    End If
                End If
                ' Exit Try jumps past the search rules to the code after End Try, so sRet keeps
                ' any direct-dial name found above.
                If Len(phoneNumber) <= lenNum Then Exit Try
                If sName = "" Then
                    col = myApp.oConfiguration.GetSearchRules()
                    If col.Count > 0 Then
                        '--- full number: 
                        sTmp = GetSearchFormat(phoneNumber, 0)
                        _db = GetDbOrgDataSession()
                        For Each oitem As Object In col
                            data = oitem
                            sName2 = SearchNameStep(_db, data, sTmp, bShow)
                            If sName2 <> "" Then
                                sRet = sName2
                                Exit For
                            End If
                        Next
                        ' sName2 holds the last result of the rule loop, so it is empty here only
                        ' when no rule matched the full number.
                        If sName2 = "" Then
                            '--- cut numbers at the end: 
                            If Len(sTmp) > 6 Then
                                For i = 1 To 4
                                    sTmp = GetSearchFormat(phoneNumber, i)
                                    '--- loop through search rules: 
                                    For Each oitem As Object In col
                                        data = oitem
                                        sName2 = SearchNameStep(_db, data, sTmp, bShow)
                                        If sName2 <> "" Then
                                            sRet = "(?) " & sName2
                                            Exit For
                                        End If
                                    Next
                                    ' The inner Exit For leaves only the rule loop; this check
                                    ' also ends the cut loop, so the longest shortened number that
                                    ' matches wins.
                                    If sName2 <> "" Then Exit For
                                Next
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            sRet = ""
        End Try
        If Not IsDbAdmin() Then _db = Nothing
        Return sRet
    End Function
    ''' <summary>
    ''' Normalises a number for index lookups: a leading "00" is dropped, then "+", spaces,
    ''' parentheses and hyphens are removed, and finally nCut characters are cut from the end.
    ''' Example: "0049 (30) 123-45" with nCut 2 becomes "49 (30) 123-45", then "493012345", then
    ''' "4930123". If nCut exceeds the cleaned length, Mid gets a negative length and throws, and
    ''' the catch returns the input unchanged.
    ''' </summary>
    Private Function GetSearchFormat(ByVal nNumber As String, ByVal nCut As Long) As String
        Try
            Dim sRes As String = ""
            Dim sTmp2 As String
            Dim sTmp As String
            sTmp2 = Mid(nNumber, 1, 2)
            If sTmp2 = "00" Then
                sTmp2 = Mid(nNumber, 3)
            Else
                sTmp2 = nNumber
            End If
            sTmp = Replace(sTmp2, "+", "")
            sTmp = Replace(sTmp, " ", "")
            sTmp = Replace(sTmp, "(", "")
            sTmp = Replace(sTmp, ")", "")
            sTmp = Replace(sTmp, "-", "")
            sTmp = Mid(sTmp, 1, Len(sTmp) - nCut)
            sRes = sTmp
            Return sRes
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            Return nNumber
        End Try
    End Function
    ''' <summary>
    ''' Runs one search rule; a rule without a table, field or display expression yields "". The
    ''' rule's field names an index made active on the own session's table, the value is looked up
    ''' with Find, and the display expression is evaluated by the own session's parser while that
    ''' table sits on the found record. oDatabaseSession must not be Nothing for the search to run;
    ''' with bShow set, the same table in that session is moved to the found record by its OID.
    ''' </summary>
    Private Function SearchNameStep(ByVal oDatabaseSession As Database, ByVal sRul As clsConfiguration.rSearchRecord, ByVal value As String, ByVal bShow As Boolean) As String
        Dim sRet As String
        Dim ssUid As String
        Dim tbl As Table
        Dim tblDisplay As Table
        Try
            sRet = ""
            If Not (sRul.table = "" Or sRul.field = "" Or sRul.display = "") Then
                If Not oDatabaseSession Is Nothing Then
                    tbl = mDatabase.Tables(sRul.table)
                    tbl.Indexes.SetActiveIndex(sRul.field, OrgDbNavEnum.ORGDBNAV_NOINDEXLOCK)
                    If tbl.Find(value) = True Then
                        sRet = mDatabase.Parser.CreateRequest(sRul.display).Evaluate()
                        ssUid = tbl.RecordOid
                        If bShow Then
                            tblDisplay = oDatabaseSession.Tables(sRul.table)
                            If ssUid <> "" Then tblDisplay.FindOid(ssUid)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            sRet = ""
        End Try
        tbl = Nothing
        tblDisplay = Nothing
        SearchNameStep = sRet
    End Function
    ''' <summary>
    ''' True only when the table allows both writing and inserting and the field allows writing with
    ''' neither NoInput nor NoUpdate set; any one restriction makes it False, as does a missing
    ''' database.
    ''' </summary>
    Friend Function IsFieldWriteable(ByVal sTable As String, ByVal sField As String) As Boolean
        Try
            Dim bRet As Boolean
            Dim tbl As Table
            bRet = False
            If IsDb() Then
                tbl = mDatabase.Tables(sTable)
                If Not tbl.CanWrite Or Not tbl.CanInsert Or Not tbl.Fields(sField).CanWrite Or tbl.Fields(sField).NoInput Or tbl.Fields(sField).NoUpdate Then
                    bRet = False
                Else
                    bRet = True
                End If
            End If
            tbl = Nothing
            IsFieldWriteable = bRet
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            IsFieldWriteable = False
        End Try
    End Function
    ''' <summary>
    ''' Returns the field's type code; 0 converted to the enum is returned both without a database
    ''' and on error.
    ''' </summary>
    Friend Function GetFieldType(ByVal sTable As String, ByVal sField As String) As OrgDbFieldTypesEnum
        Dim eRet As Integer
        Try
            eRet = 0
            If IsDb() Then
                eRet = mDatabase.Tables(sTable).Fields(sField).Type
            End If
            GetFieldType = eRet
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            GetFieldType = 0
        End Try
    End Function

    ''' <summary>
    ''' Checks an expression only by asking the own session's parser to build a request, which is
    ''' not evaluated. Any exception counts as invalid and, unlike elsewhere in this class, is not
    ''' passed to ErrorAction.
    ''' </summary>
    Friend Function IsExprOK(ByVal sRequest As String) As Boolean
        Try
            Dim bRet As Boolean
            bRet = False
            If IsDb() Then
                mDatabase.Parser.CreateRequest(sRequest)
                bRet = True
            End If
            IsExprOK = bRet
        Catch
            IsExprOK = False
        End Try
    End Function
    ''' <summary>
    ''' Fills lb with the display expression evaluated for up to max records of the table's active
    ''' master table, paired with cOidCollection entries keyed by list position: key "0" holds the
    ''' placeholder text and each later key that record's OID. It runs only when the caller's
    ''' session has a current record in the master table, and it then leaves the own master table on
    ''' that record. Example: max 3 and records giving "A", "", "B", "C", "D" list the placeholder,
    ''' A, B and C; the empty result is skipped and not counted.
    ''' </summary>
    Friend Function LoadResultToList(ByRef lb As ListBox, ByVal tbl As String, ByVal exp As String, ByVal max As Integer, ByRef cOidCollection As Collection) As Boolean
        Try
            Dim bRet As Boolean
            Dim sReq As String
            Dim tblMaster As Table
            bRet = False
            If IsDb() Then
                lb.Items.Clear()
                ' Once a database is open both are cleared, so a False result because the caller's
                ' session has no current record leaves them empty.
                cOidCollection.Clear()
                tblMaster = mDatabase.Tables(tbl).ActiveMaster
                If bStartLocal Then
                    Dim mDatabaseLocal As Database = mDatabase
                    Dim tb As Table = mDatabaseLocal.Tables(tblMaster.Name)
                    tb.GoTop()
                End If
                ' Needs mDatabaseOrgDataSession, so InitDB must have run; the current OID of its
                ' master table decides whether the list is built and where the own session is left
                ' afterwards.
                Dim ssUid As String = mDatabaseOrgDataSession.Tables(tblMaster.Name).RecordOid
                If ssUid <> "" Then
                    ' When the master table has masters of its own, its active master is moved to
                    ' the parent record the caller's session shows, so both sessions agree on that
                    ' parent before the walk.
                    If tblMaster.MasterTables = True Then
                        Dim ssMasterUid As String = mDatabaseOrgDataSession.Tables(tblMaster.Name).ActiveMaster.RecordOid
                        If ssMasterUid <> "" Then tblMaster.ActiveMaster.FindOid(ssMasterUid)
                    End If
                    tblMaster.GoTop()
                    Dim i As Long = 1
                    Dim iTmp As Integer = 0
                    ' Index 0 of both the list and the collection is the placeholder, which
                    ' SaveRecord recognises by its text and maps to the master's current record.
                    lb.Items.Insert(iTmp, myApp.Lang.Text(69, "<current record>"))
                    cOidCollection.Add(myApp.Lang.Text(69, "<current record>"), iTmp)
                    While (tblMaster.Eof = False And i <= max)
                        ' The expression is evaluated on the own session, whose master table this
                        ' loop walks, so each evaluation sees the record under the cursor.
                        sReq = mDatabase.Parser.CreateRequest(exp).Evaluate()
                        If sReq <> "" Then
                            iTmp = iTmp + 1
                            lb.Items.Insert(iTmp, sReq)
                            ' The OID is read while the table still sits on the record that
                            ' produced the text, so list entry n and collection key n describe the
                            ' same record.
                            cOidCollection.Add(tblMaster.RecordOid, iTmp)
                            i = i + 1
                        End If
                        tblMaster.Skip()
                    End While
                    If ssUid <> "" Then
                        ' Puts the own master table back on the caller's current record so later
                        ' evaluations on this session start from the same place.
                        tblMaster.FindOid(ssUid)
                    Else
                        lb.Items.Clear()
                        cOidCollection.Clear()
                    End If
                    bRet = True
                End If
            End If
            tblMaster = Nothing
            LoadResultToList = bRet
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            LoadResultToList = False
        End Try
    End Function
    ''' <summary>
    ''' True when the named table reports master tables; False without a database or on error.
    ''' </summary>
    Friend Function IsMasterOK(ByVal sTable As String) As Boolean
        Try
            Dim bRet As Boolean
            bRet = False
            If IsDb() Then
                bRet = mDatabase.Tables(sTable).MasterTables
            End If
            IsMasterOK = bRet
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            IsMasterOK = False
        End Try
    End Function
    ''' <summary>
    ''' Writes one call into sSaveTable of the caller's session, driven by the matching save-table
    ''' entry from the configuration. With bDisplay set, a master record must be available: the
    ''' placeholder text means the master table's current record, which must not be at Eof, and any
    ''' other value needs sDisplayValueOid and a successful FindOid. The record is reset to defaults
    ''' and each configured field is filled by its index code: SAR_0 to SAR_10 take a property of
    ''' oCall, any other code evaluates its field_c expression. Without a master record a message is
    ''' shown and nothing is inserted.
    ''' </summary>
    Friend Function SaveRecord(ByVal oCall As TheCall, ByVal sSaveTable As String, ByVal bDisplay As Boolean, ByVal sDisplayExp As String, ByVal sDisplayValue As String, ByVal sDisplayValueOid As String) As Boolean
        Dim data As clsConfiguration.rSaveTable = Nothing
        Dim tbl As Table = Nothing
        Dim tblDisplay As Table
        Try
            Dim bRet As Boolean
            Dim col As Collection
            Dim bFound As Boolean
            bRet = False
            If IsDb() Then
                col = myApp.oConfiguration.GetSaveTables()
                If col.Count > 0 Then
                    For Each itm As Object In col
                        Dim rItem As clsConfiguration.rSaveTable = itm
                        If rItem.table = sSaveTable Then
                            data = rItem
                            Exit For
                        End If
                    Next
                    ' An entry naming the table must have been found in the configuration;
                    ' otherwise nothing is written and False is returned.
                    If data.table <> "" Then
                        tbl = mDatabaseOrgDataSession.Tables(sSaveTable)
                        If bDisplay Then
                            tblDisplay = tbl.ActiveMaster
                            ' The placeholder is compared as translated text, so it must come from
                            ' the same myApp.Lang.Text(69) call that LoadResultToList used to fill
                            ' the list.
                            If sDisplayValue = myApp.Lang.Text(69, "<current record>") Then
                                bFound = Not tblDisplay.Eof
                            Else
                                If sDisplayValueOid Is Nothing Then
                                    bFound = False
                                Else
                                    bFound = tblDisplay.FindOid(sDisplayValueOid)
                                End If
                            End If
                        Else
                            bFound = True
                        End If
                        ' Resetting to DefaultRecord first means fields without a save rule keep
                        ' their defaults instead of the values of whatever record was current.
                        tbl.Record = tbl.DefaultRecord
                        For Each itm As Object In data.cRecordsCollection
                            Dim rec As clsConfiguration.rSaveRecord
                            rec = itm
                            If rec.field_t <> "" Then
                                Select Case rec.index
                                    Case "SAR_0"
                                        tbl.Fields(rec.field_t).Value = oCall.CallerName
                                    Case "SAR_1"
                                        tbl.Fields(rec.field_t).Value = oCall.NoteTitle
                                    Case "SAR_2"
                                        tbl.Fields(rec.field_t).Value = oCall.NoteBody
                                    Case "SAR_3"
                                        Dim date1 As Date
                                        Try
                                            ' Adding ConnectedTime to a default Date turns it into
                                            ' a Date for the field; if that fails, the error is
                                            ' reported and this field keeps its default while the
                                            ' remaining fields are still filled and the record can
                                            ' still be inserted.
                                            date1 += oCall.ConnectedTime
                                            tbl.Fields(rec.field_t).Value = date1
                                        Catch ex As Exception
                                            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
                                        End Try
                                    Case "SAR_4"
                                        tbl.Fields(rec.field_t).Value = CDbl(oCall.Charges)
                                    Case "SAR_5"
                                        tbl.Fields(rec.field_t).Value = oCall.ExternalPhoneNo
                                    Case "SAR_6"
                                        tbl.Fields(rec.field_t).Value = oCall.BeginTime
                                    Case "SAR_7"
                                        tbl.Fields(rec.field_t).Value = oCall.BeginTime
                                    Case "SAR_8"
                                        tbl.Fields(rec.field_t).Value = oCall.InternalName
                                    Case "SAR_9"
                                        tbl.Fields(rec.field_t).Value = oCall.InternalPhoneNo
                                    Case "SAR_10"
                                        tbl.Fields(rec.field_t).Value = oCall.Inbound
                                    Case Else
                                        ' Codes not listed above are treated as expressions
                                        ' evaluated by the own session's parser, so they see the
                                        ' own session's current records rather than the caller's.
                                        tbl.Fields(rec.field_t).Value = mDatabase.Parser.CreateRequest(rec.field_c).Evaluate()
                                End Select
                            End If
                        Next
                        ' The field values are already assigned at this point; without a master
                        ' record they are just not inserted.
                        If Not bFound Then
                            MsgBox(String.Format(myApp.Lang.Text(73, "The new record could not be saved to table ""{0}"" because the master table ""{1}""has no records to link to.""{2}""") + myApp.Lang.Text(74, "To avoid this error please create a record in the master table!"), tbl.Name, tbl.ActiveMaster.Name, vbCrLf), MsgBoxStyle.Exclamation)
                        Else
                            tbl.Insert()
                            bRet = True
                        End If
                        tbl = Nothing
                        tblDisplay = Nothing
                        IsDbAdmin()
                    End If
                End If
            End If
            SaveRecord = bRet
        Catch ex As Exception
            ' The nested Try makes sure that a failure while building the message still reports
            ' the original exception and returns False.
            Try
                Dim sTmp(2) As String

                ' LastSaveErrorField names the field whose value the insert rejected; when it has
                ' a name, the user gets a translated message naming table and field instead of the
                ' generic error report.
                If tbl IsNot Nothing And tbl.LastSaveErrorField.Name <> "" Then
                    Dim sMsg As String = myApp.Lang.Text(70, "The new record could not be saved to table ""{0}"" because an illegal value was supplied for the field ""{1}"".")
                    sTmp(0) = sSaveTable
                    sTmp(1) = tbl.LastSaveErrorField.Name
                    MsgBox(String.Format(sMsg, sTmp), MsgBoxStyle.Exclamation)
                Else
                    ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
                End If

                tbl = Nothing
                tblDisplay = Nothing
                IsDbAdmin()
                SaveRecord = False
            Catch ex2 As Exception
                ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
                SaveRecord = False
            End Try
        End Try
    End Function
    ''' <summary>
    ''' Adds a row at the end with sText1 in the first column and sText2 in the second.
    ''' </summary>
    Private Sub AddListViewItemAsLast(ByRef oListView As ListView, ByVal sText1 As String, ByVal sText2 As String)
        Try
            oListView.Items.Add(sText1).SubItems.Add(sText2)
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    ''' <summary>
    ''' Same as AddListViewItemAsLast, but the row goes in at the top of the list.
    ''' </summary>
    Private Sub AddListViewItemAsFirst(ByRef oListView As ListView, ByVal sText1 As String, ByVal sText2 As String)
        Try
            oListView.Items.Insert(0, sText1).SubItems.Add(sText2)
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    ''' <summary>
    ''' sProperty may list several property names separated by ";", each trimmed before comparison.
    ''' For every user with a full name, each public property that matches one of them and has a
    ''' non-empty value adds a row of full name and value, so one user can give several rows. True
    ''' is returned even without a database, with the list untouched; only an exception gives False.
    ''' </summary>
    Friend Function LoadUserPublicPropertyToListView(ByRef oListView As ListView, ByVal sProperty As String) As Boolean
        Try
            Dim bRet As Boolean
            Dim usr As User
            Dim prp As [Property]
            Dim sTmp As String
            Dim aProperty() As String
            Dim i As Long
            bRet = False
            If IsDb() Then
                aProperty = Split(sProperty, ";")
                oListView.Items.Clear()
                For Each usr In mDatabase.Users
                    If usr.FullName <> "" Then
                        sTmp = ""
                        For Each prp In usr.PublicProperties
                            For i = aProperty.GetLowerBound(0) To aProperty.GetUpperBound(0)
                                If prp.Name = Trim(aProperty(i)) Then
                                    sTmp = CStr(prp.Value)
                                    If sTmp <> "" Then AddListViewItemAsLast(oListView, usr.FullName, sTmp)
                                End If
                            Next
                        Next
                    End If
                Next
            End If
            bRet = True
            LoadUserPublicPropertyToListView = bRet
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            LoadUserPublicPropertyToListView = False
        End Try
    End Function
    ''' <summary>
    ''' One user's full name paired with one direct-dial value, collected for the direct-dial lookup
    ''' in SearchNameLoop.
    ''' </summary>
    Private Structure rInternalNumRecord
        Friend sName As String
        Friend sNumber As String
    End Structure
    ''' <summary>
    ''' Same scan as LoadUserPublicPropertyToListView, collecting name and number pairs;
    ''' SearchNameLoop compares them by exact string equality, so a number stored with spaces or a
    ''' prefix does not match the same digits without them.
    ''' </summary>
    Private Function LoadUserPublicPropertyToCollection(ByRef oCollection As Collection, ByVal sProperty As String) As Boolean
        Try
            Dim bRet As Boolean
            Dim usr As User
            Dim prp As [Property]
            Dim sTmp As String
            Dim aProperty() As String
            Dim i As Long
            Dim record As rInternalNumRecord
            bRet = False
            If IsDb() Then
                aProperty = Split(sProperty, ";")
                oCollection.Clear()
                For Each usr In mDatabase.Users
                    If usr.FullName <> "" Then
                        sTmp = ""
                        For Each prp In usr.PublicProperties
                            For i = aProperty.GetLowerBound(0) To aProperty.GetUpperBound(0)
                                If prp.Name = Trim(aProperty(i)) Then
                                    sTmp = CStr(prp.Value)
                                    If sTmp <> "" Then
                                        record.sName = usr.FullName
                                        record.sNumber = sTmp
                                        ' record is a Structure, so Add stores a boxed copy, and
                                        ' reusing the variable for the next user leaves earlier
                                        ' entries unchanged.
                                        oCollection.Add(record)
                                    End If
                                End If
                            Next
                        Next
                    End If
                Next
            End If
            bRet = True
            LoadUserPublicPropertyToCollection = bRet
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            LoadUserPublicPropertyToCollection = False
        End Try
    End Function
    ''' <summary>
    ''' Caps property names at 30 characters: a 35-character name keeps its first 30, a name of up
    ''' to 30 is returned as is. The user property setter and getter both pass names through here,
    ''' so they agree on the stored name.
    ''' </summary>
    Private Function GetPropertyName(ByVal sName As String) As String
        If Len(sName) < 31 Then
            GetPropertyName = sName
        Else
            GetPropertyName = Mid(sName, 1, 30)
        End If
    End Function
    ''' <summary>
    ''' Stores a private property of the current user on the own session: an empty value drops an
    ''' existing property, a non-empty one updates it or creates it. An empty value for a property
    ''' that does not exist changes nothing and returns False. The collection is refreshed in every
    ''' case.
    ''' </summary>
    Private Function SetCurrentUserProperty(ByVal sPropertyName As String, ByVal sPropertyValue As String) As Boolean
        Try
            Dim bRet As Boolean
            Dim prp As Properties
            Dim sSafeName As String
            Dim bFound As Boolean
            bRet = False
            sSafeName = GetPropertyName(sPropertyName)
            prp = mDatabase.Users.CurrentUser.PrivateProperties
            bFound = False
            If prp.IsItem(sSafeName) Then
                If sPropertyValue = "" Then
                    prp.Item(sSafeName).Drop()
                    bRet = True
                Else
                    prp.Item(sSafeName).Value = sPropertyValue
                    bRet = True
                End If
                bFound = True
            End If
            If Not bFound And sPropertyValue <> "" Then
                prp.Create(sSafeName, sPropertyValue)
                bRet = True
            End If
            prp.Refresh()
            SetCurrentUserProperty = bRet
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            SetCurrentUserProperty = False
        End Try
    End Function
    ''' <summary>
    ''' Leaves sPropertyValue as the caller passed it when the property does not exist and still
    ''' returns True; only an exception gives False.
    ''' </summary>
    Private Function GetCurrentUserProperty(ByVal sPropertyName As String, ByRef sPropertyValue As String) As Boolean
        Try
            Dim bRet As Boolean
            Dim sSafeName As String
            bRet = False
            sSafeName = GetPropertyName(sPropertyName)
            If mDatabase.Users.CurrentUser.PrivateProperties.IsItem(sSafeName) Then sPropertyValue = CStr(mDatabase.Users.CurrentUser.PrivateProperties.Item(sSafeName).Value)
            bRet = True
            GetCurrentUserProperty = bRet
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            GetCurrentUserProperty = False
        End Try
    End Function
    ''' <summary>
    ''' Same drop, update and create rules as SetCurrentUserProperty, on the named table's
    ''' properties and without shortening the name. It returns True for any non-empty table name
    ''' even when nothing changed, and False for an empty one.
    ''' </summary>
    Private Function SetTableProperty(ByVal sTable As String, ByVal sPropertyName As String, ByVal sPropertyValue As String) As Boolean
        Try
            Dim bRet As Boolean
            Dim prp As Properties
            Dim bFound As Boolean
            bRet = False
            If sTable <> "" Then
                prp = mDatabase.Tables(sTable).Properties
                bFound = False
                If prp.IsItem(sPropertyName) Then
                    If sPropertyValue = "" Then
                        prp.Item(sPropertyName).Drop()
                    Else
                        prp.Item(sPropertyName).Value = sPropertyValue
                    End If
                    bFound = True
                End If
                If Not bFound AndAlso sPropertyValue <> "" Then prp.Create(sPropertyName, sPropertyValue)
                prp.Refresh()
                bRet = True
            End If
            SetTableProperty = bRet
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            SetTableProperty = False
        End Try
    End Function
    ''' <summary>
    ''' Unlike the user and database getters, clears sPropertyValue first, so a missing property
    ''' reads back as an empty string.
    ''' </summary>
    Private Function GetTableProperty(ByVal sTable As String, ByVal sPropertyName As String, ByRef sPropertyValue As String) As Boolean
        Try
            Dim bRet As Boolean
            bRet = False
            sPropertyValue = ""
            If sTable <> "" Then
                Dim tbl As Table = Nothing
                tbl = mDatabase.Tables(sTable)
                If tbl.Properties.IsItem(sPropertyName) Then
                    sPropertyValue = CStr(tbl.Properties.Item(sPropertyName).Value)
                End If
                bRet = True
            End If
            GetTableProperty = bRet
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            GetTableProperty = False
        End Try
    End Function
    ''' <summary>
    ''' Never drops a property: an empty value is stored like any other, on the existing entry or on
    ''' a newly created one. An empty property name returns False.
    ''' </summary>
    Private Function SetDatabaseProperty(ByVal sPropertyName As String, ByVal sPropertyValue As String) As Boolean
        Try
            Dim bRet As Boolean
            Dim prp As Properties
            Dim bFound As Boolean
            bRet = False
            If sPropertyName <> "" Then
                prp = mDatabase.Properties
                bFound = False
                If prp.IsItem(sPropertyName) Then
                    prp.Item(sPropertyName).Value = sPropertyValue
                    bFound = True
                End If
                If Not bFound Then prp.Create(sPropertyName, sPropertyValue)
                prp.Refresh()
                bRet = True
            End If
            SetDatabaseProperty = bRet
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            SetDatabaseProperty = False
        End Try
    End Function
    ''' <summary>
    ''' Leaves sPropertyValue unchanged when the property does not exist; True for any non-empty
    ''' name, False for an empty one.
    ''' </summary>
    Private Function GetDatabaseProperty(ByVal sPropertyName As String, ByRef sPropertyValue As String) As Boolean
        Try
            Dim bRet As Boolean
            bRet = False
            If sPropertyName <> "" Then
                If mDatabase.Properties.IsItem(sPropertyName) Then
                    sPropertyValue = CStr(mDatabase.Properties.Item(sPropertyName).Value)
                End If
                bRet = True
            End If
            GetDatabaseProperty = bRet
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            GetDatabaseProperty = False
        End Try
    End Function
    ''' <summary>
    ''' Maps each property kind to where it is stored: user settings on the current user; table
    ''' settings, search keys, save records and master forms on the table named by sTmp; database
    ''' settings and the incoming-number definition on the database. The result only says whether
    ''' eType was recognised, since the setter's own result is ignored, and True is returned without
    ''' storing anything when IsDb fails.
    ''' </summary>
    Friend Function WriteProperties(ByVal sValue As String, ByVal sTmp As String, ByVal eType As clsProperties.PropertyTypeEnum) As Boolean
        Dim bRet As Boolean = True
        If IsDb() Then
            Try
                Select Case eType
                    Case clsProperties.PropertyTypeEnum.PROP_USERSETTINGS
                        SetCurrentUserProperty("PELDEVEX_UsrSet", sValue)
                    Case clsProperties.PropertyTypeEnum.PROP_TABLESETTINGS
                        SetTableProperty(sTmp, "PELDEVEX_TblSet", sValue)
                    Case clsProperties.PropertyTypeEnum.PROP_DATABASESETTINGS
                        SetDatabaseProperty("PELDEVEX_DbSet", sValue)
                    Case clsProperties.PropertyTypeEnum.PROP_TABLESEARCH
                        SetTableProperty(sTmp, "PELDEVEX_TblKey", sValue)
                    Case clsProperties.PropertyTypeEnum.PROP_SAVERECORD
                        SetTableProperty(sTmp, "PELDEVEX_TblRec", sValue)
                    Case clsProperties.PropertyTypeEnum.PROP_MASTERFORM
                        SetTableProperty(sTmp, "PELDEVEX_TblMasterForm", sValue)
                    Case clsProperties.PropertyTypeEnum.PROP_DBINCOMING
                        SetDatabaseProperty("PELDEVEX_CalledNumDef", sValue)
                    Case Else
                        bRet = False
                End Select
            Catch ex As Exception
                bRet = False
                ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            End Try
        End If
        Return bRet
    End Function
    ''' <summary>
    ''' Mirrors WriteProperties with the same property names, so a value written for one kind and
    ''' table reads back under the same kind and table. Without a database it returns True and
    ''' leaves sValue unchanged; whether a missing property clears sValue depends on the scope's
    ''' getter.
    ''' </summary>
    Friend Function ReadProperties(ByRef sValue As String, ByVal sTmp As String, ByVal eType As clsProperties.PropertyTypeEnum) As Boolean
        Dim bRet As Boolean = True
        If IsDb() Then
            Try
                Select Case eType
                    Case clsProperties.PropertyTypeEnum.PROP_USERSETTINGS
                        GetCurrentUserProperty("PELDEVEX_UsrSet", sValue)
                    Case clsProperties.PropertyTypeEnum.PROP_TABLESETTINGS
                        GetTableProperty(sTmp, "PELDEVEX_TblSet", sValue)
                    Case clsProperties.PropertyTypeEnum.PROP_DATABASESETTINGS
                        GetDatabaseProperty("PELDEVEX_DbSet", sValue)
                    Case clsProperties.PropertyTypeEnum.PROP_TABLESEARCH
                        GetTableProperty(sTmp, "PELDEVEX_TblKey", sValue)
                    Case clsProperties.PropertyTypeEnum.PROP_SAVERECORD
                        GetTableProperty(sTmp, "PELDEVEX_TblRec", sValue)
                    Case clsProperties.PropertyTypeEnum.PROP_MASTERFORM
                        GetTableProperty(sTmp, "PELDEVEX_TblMasterForm", sValue)
                    Case clsProperties.PropertyTypeEnum.PROP_DBINCOMING
                        GetDatabaseProperty("PELDEVEX_CalledNumDef", sValue)
                    Case Else
                        bRet = False
                End Select
            Catch ex As Exception
                bRet = False
                ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            End Try
        End If
        Return bRet
    End Function
    ''' <summary>
    ''' Login name of the current user on the own session; an empty string when there is no session
    ''' or the call fails.
    ''' </summary>
    Friend Function GetUserName() As String
        Try
            Return mDatabase.Users.CurrentUser.Name
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Reduces a field type to the two codes shown in the master form lists: ORGDBTYPE_LONG becomes
    ''' 2 and every other type 1.
    ''' </summary>
    Private Function GetTypeFromOrgType(ByVal eType As OrgDbFieldTypesEnum) As Integer
        Try
            Select Case eType
                Case OrgDbFieldTypesEnum.ORGDBTYPE_LONG
                    Return 2
                Case Else
                    Return 1
            End Select
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            Return 1
        End Try
    End Function
    ''' <summary>
    ''' For a table with master relations, fills cbTables with a "&lt;no selected&gt;" entry
    ''' followed by the master table of each relation, and stores in oCollection, keyed by that
    ''' master table's name, an array of unchecked ListViewItems, one per field, whose second column
    ''' is the code from GetTypeFromOrgType. A combo item's text is thus the key of its field array.
    ''' A missing argument returns False with nothing cleared; no masters or no database clears both
    ''' and returns True. Two relations to the same master table repeat a key, which Collection.Add
    ''' rejects, so the method returns False.
    ''' </summary>
    Friend Function LoadMasterTableFormParams(ByVal sTable As String, ByRef cbTables As ComboBox, ByRef oCollection As Collection) As Boolean
        Try
            Dim bRet As Boolean
            If cbTables Is Nothing Or oCollection Is Nothing Or sTable = "" Then
                Return False
            Else
                If IsDb() Then
                    Dim tbl As Table
                    tbl = mDatabase.Tables(sTable)
                    If tbl.MasterTables = True Then
                        cbTables.Items.Clear()
                        oCollection.Clear()
                        Dim tblt As Table
                        Dim rel As Relation
                        Dim fld As Field
                        Dim iTmp As Integer
                        Dim sTmp As String
                        sTmp = myApp.Lang.Text(108, "<no selected>")
                        cbTables.Items.Add(sTmp)
                        For Each rel In tbl.MasterRelations
                            cbTables.Items.Add(rel.MasterTable.Name)
                            tblt = mDatabase.Tables(rel.MasterTable.Name)
                            ' The array is sized from Fields.Count before the loop, so iTmp runs
                            ' from 0 to Count minus 1 as each field fills its slot.
                            Dim lstitm(tblt.Fields.Count - 1) As ListViewItem
                            iTmp = 0
                            For Each fld In tblt.Fields
                                lstitm(iTmp) = New ListViewItem(fld.Name)
                                lstitm(iTmp).Checked = False
                                lstitm(iTmp).SubItems.Add(GetTypeFromOrgType(fld.Type).ToString)
                                iTmp = iTmp + 1
                            Next
                            oCollection.Add(lstitm, rel.MasterTable.Name)
                        Next
                    Else
                        cbTables.Items.Clear()
                        oCollection.Clear()
                    End If
                Else
                    cbTables.Items.Clear()
                    oCollection.Clear()
                End If
            End If
            bRet = True
            Return bRet
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' One field for AddRecord: sType "1" writes sValue and "2" writes bValue; a field with any
    ''' other type is skipped.
    ''' </summary>
    Friend Structure rFieldToAdd
        Friend sName As String
        Friend sType As String
        Friend sValue As String
        Friend bValue As Boolean
    End Structure
    ''' <summary>
    ''' Inserts one record into the own session's table, whereas SaveRecord writes to the caller's
    ''' session. The record is reset to defaults, then each field in oFields is set by name. On a
    ''' rejected value the user is told which field failed; any other error goes to ErrorAction.
    ''' Without a database it returns False and inserts nothing.
    ''' </summary>
    Friend Function AddRecord(ByVal sTable As String, ByVal oFields As Collection) As Boolean
        Dim field As rFieldToAdd
        Dim tbl As Table = Nothing
        Try
            Dim bRet As Boolean
            bRet = False
            If IsDb() Then
                tbl = mDatabase.Tables(sTable)
                tbl.Record = tbl.DefaultRecord
                For Each itm As Object In oFields
                    field = itm
                    If field.sType = "1" Then '--- text
                        tbl.Fields(field.sName).Value = field.sValue
                    ElseIf field.sType = "2" Then '--- boolean
                        tbl.Fields(field.sName).Value = field.bValue
                    End If
                Next
                tbl.Insert()
                bRet = True
            End If
            tbl = Nothing
            AddRecord = bRet
        Catch ex As Exception
            Dim sTmp(2) As String
            ' AndAlso is used here, so a table that was never assigned goes straight to the
            ' generic error report.
            If tbl IsNot Nothing AndAlso tbl.LastSaveErrorField.Name <> "" Then
                Dim sMsg As String = myApp.Lang.Text(70, "The new record could not be saved to table ""{0}"" because an illegal value was supplied for the field ""{1}"".")
                sTmp(0) = tbl.Name
                sTmp(1) = tbl.LastSaveErrorField.Name
                MsgBox(String.Format(sMsg, sTmp), MsgBoxStyle.Exclamation)
            Else
                ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            End If
            AddRecord = False
        End Try
        tbl = Nothing
    End Function
    ''' <summary>
    ''' Walks every table of the own session and sends its name, the number of master relations and
    ''' each relation's master and detail table and index names to LogMe, or "NoMasters" for a table
    ''' without masters.
    ''' </summary>
    Friend Sub ListDbRelations()
        Dim tbl As Table
        Dim rel As Relation
        If IsDb() Then
            For Each tbl In mDatabase.Tables
                LogMe(tbl.Name)
                If tbl.MasterTables Then
                    LogMe("     " & tbl.MasterRelations.Count)
                    For Each rel In tbl.MasterRelations
                        LogMe("     MasterTable")
                        LogMe("     " & rel.MasterTable.Name)
                        LogMe("     " & rel.MasterIndex.Name)
                        LogMe("     DetailTable")
                        LogMe("     " & rel.DetailTable.Name)
                        LogMe("     " & rel.DetailIndex.Name)
                    Next
                Else
                    LogMe("     NoMasters")
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Accepts the server by version first and by license second: the version string of a new
    ''' Server is split on "." and its major and minor parts are compared with ver1digit and
    ''' ver2digit. A major above 4, or 4 with a minor above 0, passes directly; exactly 4.0 or an
    ''' older major passes only if the database's first license has featurecode. Examples: "5.0" and
    ''' "4.2" pass, "4.0.1" and "3.9" need the feature. Fewer than two parts, a failed feature check
    ''' or a non-numeric part show a message; an empty version string fails without one.
    ''' </summary>
    Private Function IsDbVersionOK(ByVal _oDatabase As Database) As Boolean
        Dim oSrv As New Server
        Dim sVer As String
        Dim aVer1 As String
        Dim aVer2 As String
        Dim aVer() As String
        Dim bRet As Boolean
        Try
            bRet = False
            sVer = oSrv.Version
            If sVer <> "" Then
                aVer = Split(sVer, ".") '--- major, minor, build, etc...
                If aVer.Length >= 2 Then
                    aVer1 = aVer(0)
                    aVer2 = aVer(1)
                    If (CInt(aVer1) > CInt(ver1digit)) Then
                        bRet = True
                    ElseIf (CInt(aVer1) = CInt(ver1digit)) Then
                        If (CInt(aVer2) > CInt(ver2digit)) Then
                            bRet = True
                        Else
                            If _oDatabase.Licenses(0).HasFeature(featurecode) Then
                                bRet = True
                            Else
                                MsgBox(myApp.Lang.Text(92, "Value of Feature-Code is not ""OP41"".") & " " & myApp.Lang.Text(95, "Program peldeVex will be closed!"), MsgBoxStyle.Exclamation)
                                bRet = False
                            End If
                        End If
                    Else
                        If _oDatabase.Licenses(0).HasFeature(featurecode) Then
                            bRet = True
                        Else
                            MsgBox(myApp.Lang.Text(92, "Value of Feature-Code is not ""OP41"".") & " " & myApp.Lang.Text(95, "Program peldeVex will be closed!"), MsgBoxStyle.Exclamation)
                            bRet = False
                        End If
                    End If
                Else
                    MsgBox(myApp.Lang.Text(93, "Server version checking is not possible.") & " " & myApp.Lang.Text(95, "Program peldeVex will be closed!"), MsgBoxStyle.Exclamation)
                    bRet = False
                End If
            End If
        Catch ex As Exception
            ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            MsgBox(myApp.Lang.Text(94, "Server version and Feature-Code checking is not possible.") & " " & myApp.Lang.Text(95, "Program peldeVex will be closed!"), MsgBoxStyle.Exclamation)
            bRet = False
        End Try
        oSrv = Nothing
        ' Every path stores its result here, so IsVersionOk always reflects the latest check,
        ' whichever open method ran it.
        mIsVersionOk = bRet
        Return bRet
    End Function
    ''' <summary>
    ''' Result of the latest IsDbVersionOK call, or True when no check has run yet.
    ''' </summary>
    Friend ReadOnly Property IsVersionOk() As Boolean
        Get
            Return mIsVersionOk
        End Get
    End Property
End Class
