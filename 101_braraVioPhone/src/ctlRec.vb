''' <summary>
''' usercontrol zeigt feldname und input für datensatz
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Friend Class ctlRec
    ''' <summary>
    ''' Module name constant; nothing in this class reads it.
    ''' </summary>
    Private Const gcMod = "ctlRec"

    ''' <summary>
    ''' Backing value for Id; the class only stores and returns it and does not use it for anything
    ''' else.
    ''' </summary>
    Private m_sId As String
    ''' <summary>
    ''' Selects the input control: after the FieldTyp setter it holds only "1" (textbox) or "2"
    ''' (checkbox), and SetInputVisible reads it.
    ''' </summary>
    Private m_sInpuTyp As String
    ''' <summary>
    ''' Records whether the textbox has already been narrowed; the normal setter path only moves it
    ''' from False to True.
    ''' </summary>
    Private m_bScrolingMargin As Boolean
    ''' <summary>
    ''' EscapeEvent and EnterEvent are plain delegate fields, not events: the host assigns a single
    ''' handler, and assigning again replaces it; while a field is Nothing, ctlRec_KeyDown ignores
    ''' that key.
    ''' </summary>
    Friend Delegate Sub delEvent()
    Friend EscapeEvent As delEvent
    Friend EnterEvent As delEvent

#Region "-----------------------Properties---------------------------------"
    ''' <summary>
    ''' property ID (intern)
    ''' </summary>
    ''' <returns>ID (intern)</returns>
    Friend Property Id() As String
        Get
            Try
                Return Me.m_sId
            Catch ex As Exception
                ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                Me.m_sId = Value
            Catch ex As Exception
                ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
                Me.m_sId = ""
            End Try
        End Set
    End Property

    ''' <summary>
    ''' property feldname
    ''' </summary>
    Friend Property FieldName() As String
        Get
            Try
                Return Me.lblFieldName.Text
            Catch ex As Exception
                ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                Me.lblFieldName.Text = Value
                ' Setting a field name also clears the checkbox caption, so the label carries the
                ' name for both input types.
                Me.cbxFieldValue.Text = ""
            Catch ex As Exception
                ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
                Me.lblFieldName.Text = ""
                Me.cbxFieldValue.Text = ""

            End Try
        End Set
    End Property

    ''' <summary>
    ''' eigenschaft inputtyp
    ''' </summary>
    ''' <value>1=textbox, 2=checbox</value>
    ''' <returns> (1=textbox, 2=checbox)</returns>
    Friend Property FieldTyp() As String
        Get
            Try
                Return Me.m_sInpuTyp
            Catch ex As Exception
                ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                ' Any other value, including Nothing or "", falls back to "1"; for example "3"
                ' gives a textbox.
                Select Case Value
                    Case "1", "2"
                        Me.m_sInpuTyp = Value
                    Case Else
                        Me.m_sInpuTyp = "1"
                End Select
                ' Visibility is refreshed on every assignment, so the shown control always matches
                ' the stored type.
                SetInputVisible()
            Catch ex As Exception
                ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
                Me.m_sInpuTyp = "1"
                SetInputVisible()
            End Try
        End Set
    End Property

    ''' <summary>
    ''' gewünschtes input feld sichtbar machen
    ''' </summary>
    Private Sub SetInputVisible()
        Try
            Select Case Me.m_sInpuTyp
                Case "1"
                    Me.tbFieldValue.Visible = True
                    Me.cbxFieldValue.Visible = False
                Case "2"
                    Me.tbFieldValue.Visible = False
                    Me.cbxFieldValue.Visible = True
                ' Reached only if the type was never set; it shows the textbox, the same as type
                ' "1".
                Case Else
                    Me.tbFieldValue.Visible = True
                    Me.cbxFieldValue.Visible = False
            End Select
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            Me.tbFieldValue.Visible = True
            Me.cbxFieldValue.Visible = False
        End Try
    End Sub

    ''' <summary>
    ''' Eigenschaft scrolling margin
    ''' </summary>
    ''' <returns>True, wenn margin gesetz wurde</returns>
    Private Property ScrollingMargin() As Boolean
        Get
            Try
                Return Me.m_bScrolingMargin
            Catch ex As Exception
                ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
                Return False
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                ' Only a False-to-True change acts: passing True twice narrows once, and passing
                ' False never restores the width.
                If Not Me.m_bScrolingMargin And Value Then
                    Me.m_bScrolingMargin = Value
                    ' For example, a width of 200 becomes 175; this applies even when the checkbox
                    ' type hides the textbox.
                    Me.tbFieldValue.Width = Me.tbFieldValue.Width - 25
                End If
            Catch ex As Exception
                ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
                Me.m_bScrolingMargin = False
            End Try
        End Set
    End Property

    ''' <summary>
    ''' resultat aus textbox
    ''' </summary>
    Friend ReadOnly Property TextResult() As String
        Get
            Try
                ' The textbox is read whatever FieldTyp is; the caller picks TextResult or
                ' BoolResult to match the type.
                Return Me.tbFieldValue.Text
            Catch ex As Exception
                ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
                Return ""
            End Try
        End Get

    End Property

    ''' <summary>
    ''' resultat von checkbox
    ''' </summary>
    Friend ReadOnly Property BoolResult() As Boolean
        Get
            Try
                ' Returns the checkbox state even when the textbox is the visible input.
                Return Me.cbxFieldValue.Checked
            Catch ex As Exception
                ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
                Return False
            End Try
        End Get

    End Property
#End Region

#Region "-----------------------Init---------------------------------"
    ''' <summary>
    ''' Konstruktor mit einstellungen für das control
    ''' </summary>
    Public Sub New(ByVal sId As String, ByVal sFieldName As String, ByVal sFieldTyp As String, ByVal bScrolingMargin As Boolean)
        'init
        InitializeComponent()
        Try
            ' The properties run after InitializeComponent because their setters touch the
            ' designer controls; FieldTyp sets visibility, then ScrollingMargin may narrow the
            ' textbox.
            Me.Id = sId
            Me.FieldName = sFieldName
            Me.FieldTyp = sFieldTyp
            Me.ScrollingMargin = bScrolingMargin
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
            ' The fallback restores defaults; ScrollingMargin = False leaves the width untouched,
            ' because the setter ignores False.
            Me.Id = ""
            Me.FieldName = ""
            Me.FieldTyp = "1"
            Me.ScrollingMargin = False
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' One handler serves the textbox, the checkbox and the control itself, so Escape and Enter
    ''' reach the host whichever one has focus.
    ''' </summary>
    Private Sub ctlRec_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbFieldValue.KeyDown, cbxFieldValue.KeyDown, MyBase.KeyDown
        Try
            ' Keys other than Escape and Enter are ignored.
            If e.KeyCode = Keys.Escape Then
                'abbrechen
                If Me.EscapeEvent IsNot Nothing Then
                    Me.EscapeEvent.Invoke()
                End If
            ElseIf e.KeyCode = Keys.Enter Then
                If Me.EnterEvent IsNot Nothing Then
                    Me.EnterEvent.Invoke()
                End If
            End If
        Catch ex As Exception
            ErrorAction(System.Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
    End Sub
End Class
