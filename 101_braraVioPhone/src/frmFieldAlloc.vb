' A dialog that lets the user choose which field of a database table receives a value, or choose
' no field at all. The value is either a fixed source identified by m_sIndex or an expression the
' user may edit. The caller fills the Friend fields before the form loads, and Load copies them
' into the combo and the expression box. OK runs CheckValues, writes the chosen field and
' expression back into m_sFieldT and m_sFieldC, and closes with DialogResult.OK. Entry 0 of the
' combo always stands for "no allocation", which maps to an empty m_sFieldT.
Option Explicit On 
Imports braraVio.Interop.DbServer
Imports braraVio.Interop.ExprEditor

Partial Friend Class frmFieldAlloc

    '// form-internal vars
    Friend m_bEdit As Boolean
    Friend m_sTable As String
    Friend m_sFieldC As String
    Friend m_sFieldT As String
    Friend m_sIndex As String
    Friend m_bFieldCEdit As Boolean
    ''' <summary>
    ''' Keyed by field name: IsFieldAllocated looks up cbFields.Text here, and the stored item is
    ''' the text shown as the current allocation in the conflict message.
    ''' </summary>
    Friend m_cAllocations As Collection

    ''' <summary>
    ''' Created once per form instance and reused on every click of the Edit button.
    ''' </summary>
    Private ExprEdit As ExprEditor
    Private Const gcMod As String = "frmFieldAlloc"

    Public Sub New()
        MyBase.New()

        '//initialization
        m_cAllocations = New Collection()
        ExprEdit = New ExprEditor()
        '// This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Returns without touching the combo when no table is set. The empty-field flag is taken
    ''' before the combo is loaded, so the placeholder entry is selected only when there is no
    ''' current target field.
    ''' </summary>
    Private Sub LoadFields()
        Try
            Dim sNFA As String
            If m_sTable = "" Then Exit Sub
            Dim bNFA As Boolean
            sNFA = "<no allocation>"
            cbFields.Items.Clear()
            If m_sFieldT = "" Then bNFA = True
            myApp.oDatabase.LoadFieldsToCombo(cbFields, m_sTable, m_sFieldT)
            If Not (myApp.Lang Is Nothing) Then
                sNFA = myApp.Lang.Text(22, "<no allocation>")
            End If
            ' Inserted after the database fields, so those fields shift down by one and index 0 is
            ' always the placeholder; OK_Button_Click and CheckValues both test SelectedIndex = 0
            ' on that basis.
            cbFields.Items.Insert(0, sNFA)
            ' When m_sFieldT is set, the selection stays as LoadFieldsToCombo left it.
            If bNFA = True Then cbFields.SelectedIndex = 0
        Catch e As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), e.ToString, e.Message, "", False, True)
        End Try
    End Sub

    Private Sub frmFieldAlloc_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If e.KeyCode = Keys.Escape Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Private Sub frmFieldAlloc_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If Not (myApp.Lang Is Nothing) Then myApp.Lang.TranslateForm(Me)
            ' The title is replaced only when adding, and only if a language object exists;
            ' otherwise the translated designer title stays.
            If (m_bEdit = False _
            AndAlso Not (myApp.Lang Is Nothing)) Then Me.Text = myApp.Lang.Text(53, "Add field allocation")
            Call LoadFields()
            tbExpression.Text = m_sFieldC
            ' When m_bFieldCEdit is False the expression is fixed, and CheckValues checks the
            ' target field's type instead of the expression.
            tbExpression.Enabled = m_bFieldCEdit
            Edit_Button.Enabled = m_bFieldCEdit
        Catch e2 As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), e2.ToString, e2.Message, "", False, True)
        End Try
    End Sub

    Private Sub cbFields_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbFields.TextChanged
        OK_Button.Enabled = CheckFilling()
    End Sub

    Private Sub tbExpression_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbExpression.TextChanged
        OK_Button.Enabled = CheckFilling()
    End Sub

    Private Sub Edit_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Edit_Button.Click
        Dim sExp As String
        Dim sTitle As String
        Try
            sExp = tbExpression.Text
            sTitle = myApp.Lang.Text(102, "Expression")
            ' An error is reported, and the textbox keeps its text.
            Call ExprEdit.ShowDialog(Me.Handle.ToInt32, _
                                    sExp, myApp.Database, Nothing, sTitle, False, False, False, False)
            ' The textbox changes only when the editor returned a different string, and that
            ' change re-runs CheckFilling through TextChanged.
            If (sExp <> tbExpression.Text) Then
                tbExpression.Text = sExp
            End If
        Catch e2 As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), e2.ToString, e2.Message, "", False, True)
        End Try
    End Sub

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            ' On a failed check the form stays open and neither m_sFieldT nor m_sFieldC is
            ' changed.
            If Me.CheckValues = True Then
                ' The placeholder entry maps to an empty target field and does not store its
                ' display text.
                If cbFields.SelectedIndex = 0 Then
                    m_sFieldT = ""
                Else
                    m_sFieldT = cbFields.Text
                End If
                m_sFieldC = tbExpression.Text
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch e2 As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), e2.ToString, e2.Message, "", False, True)
        End Try
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Try
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch e2 As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), e2.ToString, e2.Message, "", False, True)
        End Try
    End Sub

    Private Sub Help_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Help_Button.Click
        ShowHelp()
    End Sub

    ''' <summary>
    ''' The field already held by this allocation does not count as taken. For example, with
    ''' m_sFieldT "Name", choosing "Name" gives False, while choosing "City" gives True only if
    ''' "City" is a key in m_cAllocations. On an error this returns True, so CheckValues blocks OK.
    ''' </summary>
    Private Function IsFieldAllocated() As Boolean
        Try
            If (m_sFieldT <> cbFields.Text) Then
                Return (m_cAllocations.Contains(cbFields.Text))
            Else
                Return (False)
            End If
        Catch e As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), e.ToString, e.Message, "", False, True)
            Return (True)
        End Try
    End Function

    ''' <summary>
    ''' Called only after IsFieldAllocated returned True, so the key is present in the collection.
    ''' </summary>
    Private Function GetAllocatedTo() As String
        Try
            Return (m_cAllocations.Item(cbFields.Text))
        Catch e As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), e.ToString, e.Message, "", False, True)
            Return ("")
        End Try
    End Function

    ''' <summary>
    ''' Starts at False, so a failing database call leaves the field treated as not writable.
    ''' </summary>
    Private Function IsFieldWritable() As Boolean
        Try
            IsFieldWritable = False
            IsFieldWritable = myApp.oDatabase.IsFieldWriteable(m_sTable, cbFields.Text)
        Catch e As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), e.ToString, e.Message, "", False, True)
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Maps m_sIndex to the one field type it requires and compares it for exact equality with the
    ''' field's type. For example, "SAR_4" needs DOUBLE, so a LONG field is refused even though it
    ''' is numeric. An unknown index yields INVALID.
    ''' </summary>
    Private Function IsTypOK() As Boolean
        Try
            Dim i_TypC As OrgDbFieldTypesEnum
            Dim i_TypT As OrgDbFieldTypesEnum
            ' This mapping must match the one in GetFieldCTyp, or the error message names a
            ' different type from the one that was checked.
            Select Case m_sIndex
                Case "SAR_0", "SAR_1", "SAR_2", "SAR_5", "SAR_8", "SAR_9"
                    i_TypC = OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_TEXT
                Case "SAR_3", "SAR_6", "SAR_7"
                    i_TypC = OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_DATE
                Case "SAR_4"
                    i_TypC = OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_DOUBLE
                Case "SAR_10"
                    i_TypC = OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_BOOL
                Case Else
                    i_TypC = OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_INVALID
            End Select

            i_TypT = myApp.oDatabase.GetFieldType(m_sTable, cbFields.Text)
            If (i_TypC <> i_TypT) Then
                Return (False)
            Else
                Return (True)
            End If
        Catch e As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), e.ToString, e.Message, "", False, True)
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Validation is done entirely by the database object; any exception counts as an invalid
    ''' expression.
    ''' </summary>
    Private Function IsExpresionOK() As Boolean
        Try
            Dim Expression As String
            Expression = Me.tbExpression.Text
            If myApp.oDatabase.IsExprOK(Expression) Then
                Return (True)
            Else
                Return (False)
            End If
        Catch e As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), e.ToString, e.Message, "", False, True)
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Produces the type name of the chosen field for the mismatch message. DOCUMENT and LONG
    ''' return raw enum names without translation, and other types return "NULL".
    ''' </summary>
    Private Function GetFieldTTyp() As String
        Try
            Select Case myApp.oDatabase.GetFieldType(m_sTable, cbFields.Text)
                Case OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_BOOL
                    Return (myApp.Lang.Text(59, "Boolean (Yes/No)"))
                Case OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_TEXT
                    Return (myApp.Lang.Text(58, "String (Unicode Text)"))
                Case OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_DATE
                    Return (myApp.Lang.Text(60, "Date (Date & Time)"))
                Case OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_DOCUMENT
                    Return ("ORGDB_FIELDTYPE_DOCUMENT")
                Case OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_DOUBLE
                    Return (myApp.Lang.Text(61, "Double (Floating point number)"))
                Case OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_LONG
                    Return ("ORGDB_FIELDTYPE_LONG")
                Case Else
                    Return ("NULL")
            End Select
        Catch e As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), e.ToString, e.Message, "", False, True)
            Return ("NULL")
        End Try
    End Function

    ''' <summary>
    ''' Produces the text for the type that IsTypOK requires, using the same m_sIndex groups.
    ''' </summary>
    Private Function GetFieldCTyp() As String
        Try
            Select Case m_sIndex
                Case "SAR_0", "SAR_1", "SAR_2", "SAR_5", "SAR_8", "SAR_9"
                    Return (myApp.Lang.Text(58, "String (Unicode Text)"))
                Case "SAR_3", "SAR_6", "SAR_7"
                    Return (myApp.Lang.Text(60, "Date (Date & Time)"))
                Case "SAR_4"
                    Return (myApp.Lang.Text(61, "Double (Floating point number)"))
                Case "SAR_10"
                    Return (myApp.Lang.Text(59, "Boolean (Yes/No)"))
                Case Else
                    Return ("NULL")
            End Select
        Catch e As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), e.ToString, e.Message, "", False, True)
            Return ("NULL")
        End Try
    End Function

    ''' <summary>
    ''' Checks run in a fixed order: placeholder, allocation conflict, writability, and then either
    ''' the type or the expression depending on m_bFieldCEdit. The first failure shows a message,
    ''' focuses the control at fault and returns False.
    ''' </summary>
    Private Function CheckValues() As Boolean
        ' Holds three format arguments, 0 to 2. Slot 0 is always a line break for {0}, and
        ' messages use {1} and {2} for their values.
        Dim saFirstArg(2) As String
        Dim sMsg As String

        Try
            CheckValues = False
            ' Choosing no target field passes without any further checks.
            If cbFields.SelectedIndex = 0 Then
                CheckValues = True
            Else
                If (IsFieldAllocated() = True) Then
                    sMsg = myApp.Lang.Text(54, "This action is not possible because this field is already allocated.{0}Current allocation: ""{1}""")
                    saFirstArg(0) = vbCrLf
                    saFirstArg(1) = GetAllocatedTo()
                    MsgBox(String.Format(sMsg, saFirstArg), MsgBoxStyle.Exclamation)
                    cbFields.Focus()
                    Return (False)
                End If
                If (IsFieldWritable() = False) Then
                    sMsg = myApp.Lang.Text(55, "The field ""{1}"" can not be allocated because it allows no manual entry.")
                    saFirstArg(0) = vbCrLf
                    saFirstArg(1) = cbFields.Text
                    MsgBox(String.Format(sMsg, saFirstArg), MsgBoxStyle.Exclamation)
                    cbFields.Focus()
                    Return (False)
                End If
                ' With a fixed expression only the type can be wrong; with an editable expression
                ' only its validity is checked, and the type is not.
                If (Me.m_bFieldCEdit = False) Then
                    If (IsTypOK() = False) Then
                        sMsg = myApp.Lang.Text(56, "This allocation is not possible because this field is of type ""{1}"" and as such does not support the required data type. The target field must be of type ""{2}"".")
                        saFirstArg(0) = vbCrLf
                        saFirstArg(1) = GetFieldTTyp()
                        saFirstArg(2) = GetFieldCTyp()
                        MsgBox(String.Format(sMsg, saFirstArg), MsgBoxStyle.Exclamation)
                        cbFields.Focus()
                        Return (False)
                    End If
                    Return (True)
                Else
                    If (Me.IsExpresionOK = False) Then
                        sMsg = myApp.Lang.Text(62, "The expression ""{1}"" is invalid. Please check the expression.")
                        saFirstArg(0) = vbCrLf
                        saFirstArg(1) = tbExpression.Text
                        MsgBox(String.Format(sMsg, saFirstArg), MsgBoxStyle.Exclamation)
                        tbExpression.Focus()
                        Return (False)
                    Else
                        Return (True)
                    End If
                End If
            End If
        Catch e As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), e.ToString, e.Message, "", False, True)
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Only enables OK; the real validation happens in CheckValues. The placeholder text is
    ''' non-empty, so it meets the combo condition.
    ''' </summary>
    Private Function CheckFilling() As Boolean
        Try
            If ((cbFields.Text <> "") _
            And (tbExpression.Text <> "")) Then
                Return (True)
            Else
                Return (False)
            End If
        Catch e As Exception
            ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), e.ToString, e.Message, "", False, True)
        End Try
    End Function

End Class
