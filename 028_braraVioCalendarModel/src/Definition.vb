''' <summary>
''' Holds descriptive settings as a plain mutable property bag, where each property reads and writes
''' one private field with no validation, conversion or change notification. No field has an
''' initializer, so each String property returns Nothing and IsMonthIndex returns False until a
''' caller assigns it. Entry exposes one instance through its Definition property.
''' </summary>
Public Class Definition
    Private _displayName As String
    Public Property DisplayName() As String
        Get
            Return _displayName
        End Get
        Set(value As String)
            _displayName = value
        End Set
    End Property

    ''' <summary>
    ''' Separate from Entry.TableName; assigning either one leaves the other unchanged.
    ''' </summary>
    Private _table As String
    Public Property Table() As String
        Get
            Return _table
        End Get
        Set(value As String)
            _table = value
        End Set
    End Property

    ''' <summary>
    ''' Separate from Entry.InfoPrq, which has its own backing field; nothing here copies one value
    ''' into the other.
    ''' </summary>
    Private _infoPrq As String
    Public Property InfoPrq() As String
        Get
            Return _infoPrq
        End Get
        Set(value As String)
            _infoPrq = value
        End Set
    End Property

    Private _description As String
    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(value As String)
            _description = value
        End Set
    End Property

    Private _index As String
    Public Property Index() As String
        Get
            Return _index
        End Get
        Set(value As String)
            _index = value
        End Set
    End Property

    Private _blockPrq As String
    Public Property BlockPrq() As String
        Get
            Return _blockPrq
        End Get
        Set(value As String)
            _blockPrq = value
        End Set
    End Property

    ''' <summary>
    ''' The only Boolean in the class, so when unset it reads as False rather than Nothing.
    ''' </summary>
    Private _isMonthIndex As Boolean
    Public Property IsMonthIndex() As Boolean
        Get
            Return _isMonthIndex
        End Get
        Set(value As Boolean)
            _isMonthIndex = value
        End Set
    End Property

    Private _ltTyp As String
    Public Property LtTyp() As String
        Get
            Return _ltTyp
        End Get
        Set(value As String)
            _ltTyp = value
        End Set
    End Property

    Private _ltStatus As String
    Public Property LtStatus() As String
        Get
            Return _ltStatus
        End Get
        Set(value As String)
            _ltStatus = value
        End Set
    End Property

    ''' <summary>
    ''' FieldFrom and FieldTo are stored exactly as given; no check relates the two values to each
    ''' other.
    ''' </summary>
    Private _fieldFrom As String
    Public Property FieldFrom() As String
        Get
            Return _fieldFrom
        End Get
        Set(value As String)
            _fieldFrom = value
        End Set
    End Property

    Private _fieldTo As String
    Public Property FieldTo() As String
        Get
            Return _fieldTo
        End Get
        Set(value As String)
            _fieldTo = value
        End Set
    End Property

    ''' <summary>
    ''' The backing field is spelled _personResponsbile while the property is PersonResponsible, so
    ''' search for both spellings when renaming.
    ''' </summary>
    Private _personResponsbile As String
    Public Property PersonResponsible() As String
        Get
            Return _personResponsbile
        End Get
        Set(value As String)
            _personResponsbile = value
        End Set
    End Property

    ''' <summary>
    ''' Typed String rather than Boolean, so callers must compare its text; when unset it is
    ''' Nothing, not False.
    ''' </summary>
    Private _isAppointmentTable As String
    Public Property IsAppointmentTable() As String
        Get
            Return _isAppointmentTable
        End Get
        Set(value As String)
            _isAppointmentTable = value
        End Set
    End Property
End Class
