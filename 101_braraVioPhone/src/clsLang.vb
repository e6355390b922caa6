' Translates the text of Windows Forms and message strings using an Access language database read
' through the Jet OLE DB provider. The constructor only resolves the database path; init then
' opens the connection, picks the language column and sets the OK flag, and every lookup is
' skipped while that flag is False. TranslateForm streams a form's rows against a flat collection
' of its controls and strip items, while TranslateFormQuick loads the rows into a hashtable and
' walks the control tree. finish closes the connection, after which Text returns only its
' defaults.
Imports System.Windows.Forms
Imports System
Imports System.Data.OleDb
<System.Runtime.InteropServices.ComVisible(False)> Friend Class clsLang

    Private Const gcMod As String = "clsLang"
    '+++ module variables
    Private mCurrentLanguage As String
    Private Const DEFAULT_LANG As String = "Deutsch"
    Private mdbPath As String
    Private mConnectionString As String
    Protected mConnection As OleDb.OleDbConnection
    '+++
    Friend Sub New()
        ' An empty path is the signal init uses to skip opening any database.
        mdbPath = ""
        Try
            mdbPath = modTools.GetLanguageDbPath()
        Catch ex As Exception
            modError.ErrorAction(Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

    Friend ReadOnly Property OK() As Boolean
        Get
            Return mConnectionOK
        End Get
    End Property
    ''' <summary>
    ''' Picks the column name used by Text and GetRecordData from table ALLG, matching the row's
    ''' third column against the culture's two-letter code. For example, culture "de" matches a row
    ''' whose third column is "DE" (case-insensitive), and that row's second column becomes
    ''' mCurrentLanguage.
    ''' </summary>
    Private Sub SelectLanguage()
        Dim s As String = Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName
        Dim sql As String = "Select * from ALLG"
        Try
            Dim l As OleDbCommand = New OleDbCommand(sql, mConnection)
            Dim myReader1 As OleDbDataReader = Nothing

            mCurrentLanguage = ""

            Try
                myReader1 = l.ExecuteReader()
                Do While (myReader1.Read())
                    If UCase(Trim("" & myReader1(2))) = UCase(s) Then
                        mCurrentLanguage = "" & myReader1(1)
                        ' Leaving here skips the default assignment at the end, so the matched
                        ' name is kept; the Finally block still disposes the reader and command.
                        Exit Sub
                    End If
                Loop
            Catch ex As Exception
                modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            Finally
                If (Not (myReader1 Is Nothing)) Then
                    myReader1.Dispose()
                    myReader1 = Nothing
                    l.Dispose()
                    l = Nothing
                End If
            End Try
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            CloseAllConnections()
        End Try
        ' Reached when no row matches or a query fails, so the language always falls back to
        ' DEFAULT_LANG.
        mCurrentLanguage = DEFAULT_LANG
    End Sub
    Friend Sub init()
        Dim cs As OleDbConnectionStringBuilder
        Try
            ' With no path, OK stays False and Text returns only its supplied defaults.
            If mdbPath = "" Then
                '*** no language db
                Exit Sub
            End If
            cs = New OleDbConnectionStringBuilder
            cs.DataSource = mdbPath
            cs.Provider = "Microsoft.Jet.OLEDB.4.0"
            mConnectionString = cs.ConnectionString
            mConnection = New OleDb.OleDbConnection(mConnectionString)
            mConnection.Open()

            ' The language must be chosen before the flag is raised, because every query builds
            ' its column name from mCurrentLanguage.
            SelectLanguage()

            mConnectionOK = True
            cs = Nothing
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            CloseAllConnections()
            cs = Nothing
        End Try
    End Sub
    Private Sub CloseAllConnections()
        Try
            ' Close runs only while the flag is set and the connection is open; the flag is
            ' cleared afterwards, so every later lookup is skipped.
            If mConnectionOK AndAlso mConnection.State = ConnectionState.Open Then
                mConnection.Close()
            End If
            mConnection.Dispose()
            mConnection = Nothing
            mConnectionOK = False
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    Friend Sub finish()
        If mConnectionOK Then
            CloseAllConnections()
        End If
    End Sub
    Friend Property CurrentLanguage() As String
        Get
            Return mCurrentLanguage
        End Get
        Set(ByVal value As String)
            mCurrentLanguage = value
        End Set
    End Property
    ''' <summary>
    ''' Gates every database access; it is set only after init opens the connection and selects the
    ''' language.
    ''' </summary>
    Private mConnectionOK As Boolean
    ''' <summary>
    ''' Every "%s" or "%S" in the text is replaced, e.g. "File %s saved" with value "a.txt" gives
    ''' "File a.txt saved".
    ''' </summary>
    Friend Function TextS(ByVal ID As Long, Optional ByVal value As String = "") As String
        Return Replace(Replace(Text(ID), "%s", value), "%S", value)
    End Function
    Friend Function Text(ByVal ID As Long, Optional ByVal defRes As String = "") As String
        Dim s As String = ""
        If mConnectionOK Then
            Try
                ' The current language name is used as the column and the numeric ID as the row
                ' key of table Texte.
                Dim sql As String = "Select " & mCurrentLanguage & " from Texte WHERE ID=" & ID
                Dim l As OleDbCommand = New OleDbCommand(sql, mConnection)
                Dim myReader1 As OleDbDataReader = Nothing
                Try
                    myReader1 = l.ExecuteReader()
                    If myReader1.Read() Then
                        ' Only the first row is read; concatenating with "" turns a DBNull cell
                        ' into an empty string.
                        s = "" & myReader1(0)
                    End If
                    myReader1.Dispose()
                    myReader1 = Nothing
                    l.Dispose()
                    l = Nothing
                Catch ex As Exception
                    ' After a failed query the connection is closed, so all further calls return
                    ' only their defaults.
                    CloseAllConnections()
                    modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
                End Try
            Catch ex As Exception
                modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            End Try
        End If
        ' An empty translation is replaced by defRes when one is given, otherwise "" is returned.
        If s = "" And defRes <> "" Then
            s = defRes
        End If
        Return s
    End Function
    ''' <summary>
    ''' Returns an open reader with ControlName in column 0 and the current language's text in
    ''' column 1, from the table named after the form; the caller must dispose it.
    ''' </summary>
    Private Function GetRecordData(ByVal name As String) As OleDb.OleDbDataReader
        Try
            Dim sql As String = "Select ControlName," & mCurrentLanguage & " from " & name
            Dim l As OleDbCommand = New OleDbCommand(sql, mConnection)
            Try
                Return l.ExecuteReader()
            Catch ex As Exception
                modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
                Return Nothing
            Finally
                l.Dispose()
            End Try

        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Searches the 1-based collection for the first item with this name. A ToolStripComboBox
    ''' receives the text as its tooltip, any other item as its Text, even when the value is empty.
    ''' </summary>
    Private Sub SetValueToControl(ByRef cc As Collection, ByVal name As String, ByVal value As String)
        If cc Is Nothing Then
            Exit Sub
        End If
        Try
            Dim i As Integer
            For i = 1 To cc.Count
                If cc.Item(i).Name = name Then
                    If TypeOf (cc.Item(i)) Is ToolStripComboBox Then
                        cc.Item(i).ToolTipText() = value
                    Else
                        cc.Item(i).Text() = value
                    End If

                    ' Removing the match shrinks later searches, and a second row with the same
                    ' name reaches the next item of that name, if there is one.
                    cc.Remove(i)
                    Exit Sub

                End If
            Next
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub
    Private Sub AddCtrl(ByVal cc As Collection, ByVal ct As Control)
        If cc Is Nothing Then
            Exit Sub

        End If
        If ct Is Nothing Then
            Exit Sub
        End If
        Try
            ' Unnamed controls are not added, but their children are still walked below.
            If ct.Name <> "" Then
                cc.Add(ct)
            End If
            Dim i As Integer
            For i = 0 To ct.Controls.Count - 1
                AddCtrl(cc, ct.Controls(i))
            Next
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub
    Private Sub AddToolCtrl(ByVal t As ToolStrip, ByRef col As Collection)
        Try
            Dim i As Integer
            ' Only the strip's top-level items are gathered.
            For i = 0 To t.Items.Count - 1
                If t.Items(i).Name <> "" Then
                    col.Add(t.Items(i))
                End If
            Next
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    Private Sub AddMenuCtrl(ByVal t As MenuStrip, ByRef col As Collection)
        Try
            Dim i As Integer
            Dim tt As ToolStripMenuItem
            For i = 0 To t.Items.Count - 1
                If t.Items(i).Name <> "" Then
                    col.Add(t.Items(i))
                End If
                ' For menu items, one level of drop-down items is also gathered; deeper submenus
                ' are not.
                tt = TryCast(t.Items(i), ToolStripMenuItem)
                If tt Is Nothing Then Continue For
                Dim j As Integer
                For j = 0 To tt.DropDownItems.Count - 1
                    If tt.DropDownItems(j).Name <> "" Then
                        col.Add(tt.DropDownItems(j))
                    End If

                Next
            Next

        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
    Friend Function GetAllControls(ByVal ff As Form) As Collection
        Dim col As New Collection
        Try

            ' The form goes first so that a row carrying the form's name sets its caption.
            col.Add(ff)
            Dim i As Integer
            Dim m As MenuStrip
            Dim t As ToolStrip
            For i = 0 To ff.Controls.Count - 1
                ' MenuStrip derives from ToolStrip, so it must be tested first or its drop-down
                ' items would be missed.
                If TypeOf ff.Controls(i) Is MenuStrip Then
                    m = CType(ff.Controls(i), MenuStrip)
                    AddMenuCtrl(m, col)
                Else
                    If TypeOf ff.Controls(i) Is ToolStrip Then
                        t = CType(ff.Controls(i), ToolStrip)
                        AddToolCtrl(t, col)
                    Else
                        AddCtrl(col, ff.Controls(i))
                    End If
                End If
            Next
            Return col
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Walks the Controls tree recursively with late binding; ToolStrip items are not in Controls,
    ''' so unlike TranslateForm this path does not reach menu or toolbar entries.
    ''' </summary>
    Private Sub TranslateControl(ByVal contr As Object, ByVal col As Hashtable)
        If contr Is Nothing Then Exit Sub
        If col Is Nothing Then Exit Sub
        If col.Count < 1 Then Exit Sub
        ' A name missing from the table yields Nothing and an empty cell DBNull; both concatenate
        ' to "", so the control keeps its text.
        Dim caption As String = "" & col.Item(contr.Name)
        ' An empty caption leaves the control's existing text unchanged.
        If caption <> "" Then

            If TypeOf contr Is ToolStripComboBox Then
                contr.ToolTipText = caption
            Else
                contr.Text = caption
            End If
        End If
        Dim i As Integer
        For i = 0 To contr.Controls.Count - 1
            TranslateControl(contr.Controls(i), col)
        Next
    End Sub

    Friend Sub TranslateFormQuick(ByRef myForm As Windows.Forms.Form)
        Try
            If mConnectionOK Then
                Dim name As String = myForm.Name
                ' The whole form table is loaded into a hashtable once, so each control needs only
                ' a single lookup by name.
                Dim col As Hashtable = GetRecordCollect(name)
                If Not col Is Nothing Then
                    TranslateControl(myForm, col)

                End If
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub
    Private Function GetRecordCollect(ByVal formName As String) As Hashtable
        Dim col As Hashtable = Nothing
        Try
            Dim dr As OleDb.OleDbDataReader = GetRecordData(formName)

            If dr IsNot Nothing Then
                col = New Hashtable
                Do While dr.Read()
                    ' Hashtable.Add throws on a duplicate ControlName; the handler below then
                    ' discards the table and the form stays untranslated.
                    col.Add((dr.Item(0)), (dr.Item(1)))
                Loop
                dr.Dispose()

            End If

            Return col
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            If Not col Is Nothing Then
                col.Clear()
                col = Nothing

            End If
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Reads the rows one at a time and assigns each to the matching control from GetAllControls.
    ''' For example, a row ("btnOk", "OK") sets the first collected item named btnOk and removes it
    ''' from the collection.
    ''' </summary>
    Friend Sub TranslateForm(ByRef myForm As Form)
        Try
            If mConnectionOK Then
                Dim name As String = myForm.Name
                Dim dr As OleDb.OleDbDataReader = GetRecordData(name)
                If dr Is Nothing Then
                    Exit Sub
                End If
                Dim cc As Collection = GetAllControls(myForm)
                If cc Is Nothing Then
                    dr.Dispose()
                    Exit Sub
                End If
                ' A collection that cannot be built or is empty leaves nothing to translate, so
                ' the reader is released and the form is left as it is.
                If cc.Count < 1 Then
                    dr.Dispose()
                    Exit Sub
                End If
                Do While dr.Read()
                    SetValueToControl(cc, "" & dr(0), "" & dr(1))
                Loop
                ' Clearing only empties this temporary list; the controls on the form are
                ' untouched.
                cc.Clear()
                dr.Dispose()
            End If
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
End Class
