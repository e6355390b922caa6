' Dialog for choosing a table, a key field of that table and a display expression for one search
' record. The caller assigns the record through SearchRul before showing the form. Load fills the
' table combo with the record's table preselected, and each table selection reloads the field
' combo with the record's field preselected. The display expression can be typed or built in the
' external expression editor against the chosen table. OK writes the three values back into the
' record for the caller to read through SearchRul; Cancel and Escape close without calling Save.
Imports System.Reflection

Friend Class frmSearchConf

    Inherits System.Windows.Forms.Form
#Region "Member"
    Private Const gcMod As String = "frmSearchConf"

    Private mEdit As Boolean
    ''' <summary>
    ''' Record being edited; it has to be assigned through SearchRul before Load runs, because Load
    ''' and LoadFields read its table, field and display values.
    ''' </summary>
    Private rul As clsConfiguration.rSearchRecord
    Dim ExprEdit As New braraVio.Interop.ExprEditor.ExprEditor
    ''' <summary>
    ''' Working copy of the expression handed to the editor and compared with the text box once the
    ''' editor returns.
    ''' </summary>
    Dim sExpr As String

#End Region

#Region "Construction"



    Friend Sub New(ByVal edit As Boolean)
        InitializeComponent()
        mEdit = edit
    End Sub


#End Region

#Region "Form Events"

    Private Sub frmSearchConf_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Escape Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Private Sub frmSearchConf_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            myApp.Lang.TranslateForm(Me)

            LoadTables()
            tbDisplay.Text = rul.display
        Catch ex As Exception
            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub
#End Region

#Region "Private Methods"

    Private Sub LoadTables()
        Dim prevValue As String = ""
        prevValue = rul.table
        ' When loading fails the combo is emptied, so no stale table list stays on screen.
        If Not myApp.oDatabase.LoadTablesToCombo(Me.cbTables, prevValue) Then
            cbTables.Items.Clear()
        End If

    End Sub

    Private Sub LoadFields(ByVal sTable As String)
        Dim prevValue As String = ""
        Dim sKeyName As String = ""
        prevValue = sTable
        sKeyName = rul.field
        ' The selected table decides which keys are listed, while the record's stored field picks
        ' the entry to preselect.
        If Not myApp.oDatabase.LoadKeysToCombo(Me.cbFields, prevValue, sKeyName) Then
            cbFields.Items.Clear()
        End If

    End Sub

    Private Sub cbTables_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbTables.SelectedIndexChanged
        Try
            Dim sTable As String = CStr(cbTables.SelectedItem)
            LoadFields(sTable)
        Catch ex As Exception
            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try

    End Sub

    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        Try
            ' The editor is opened against a table's definition, so without a table name nothing
            ' happens.
            If Me.cbTables.Text = "" Then Exit Sub

            sExpr = Me.tbDisplay.Text
            Dim Pr As String = myApp.Lang.Text(101, "Display")
            Dim t As braraVio.Interop.DbServer.Table = myApp.oDatabase.GetTable(Me.cbTables.Text)

            ExprEdit.ShowDialog(Me.Handle.ToInt32, sExpr, myApp.Database, t, Pr, False, False, False, False)
            ' The text box is rewritten only when the editor returned a different string.
            If Not sExpr = Me.tbDisplay.Text Then
                Me.tbDisplay.Text = sExpr
            End If
        Catch ex As Exception
            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub

#End Region

#Region "Save"
    Private Sub Save()
        Try
            rul.table = cbTables.SelectedItem
            rul.field = cbFields.SelectedItem
            rul.display = tbDisplay.Text
        Catch ex As Exception
            Call ErrorAction(MethodBase.GetCurrentMethod(), ex.ToString, ex.Message, "", False, True)
            ' On failure the record is set to Nothing, and the caller reads that through
            ' SearchRul; DialogResult was already set to OK before Save ran.
            rul = Nothing
        End Try
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Call Save()
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
#End Region

#Region "Properties"
    Friend Property SearchRul() As clsConfiguration.rSearchRecord
        Get
            Return rul
        End Get
        Set(ByVal Value As clsConfiguration.rSearchRecord)
            rul = Value
        End Set
    End Property
#End Region

End Class
