' Represents one record as a mutable set of properties, each backed by a private field with an
' initializer so that an unset Entry still has usable values. String fields start as String.Empty,
' Booleans start as False, and the attached Definition starts as a new empty instance. The start
' and end dates start inverted, at Date.MaxValue and Date.MinValue. Only the constructor that
' takes recordOid checks anything; every setter stores its value as given.
Imports Microsoft.VisualBasic


Public Class Entry

    ''' <summary>
    ''' Created eagerly so that Definition is not Nothing on a new Entry; the setter accepts
    ''' Nothing, and after that, member access through Definition throws NullReferenceException.
    ''' </summary>
    Private _tableDefinition As New Definition
    Public Property Definition() As Definition
        Get
            Return _tableDefinition
        End Get
        Set(value As Definition)
            _tableDefinition = value
        End Set
    End Property

    Private _infoPrq As String = String.Empty
    Public Property InfoPrq() As String
        Get
            Return _infoPrq
        End Get
        Set(value As String)
            _infoPrq = value
        End Set
    End Property

    Private _tableName As String = String.Empty
    Public Property TableName() As String
        Get
            Return _tableName
        End Get
        Set(value As String)
            _tableName = value
        End Set
    End Property

    ''' <summary>
    ''' The default is inverted relative to EndDate, so an Entry whose dates were never set has
    ''' StartDate after EndDate, and a check such as StartDate &lt;= EndDate is False until both are
    ''' assigned.
    ''' </summary>
    Private _startDate As Date = Date.MaxValue
    Public Property StartDate() As Date
        Get
            Return _startDate
        End Get
        Set(value As Date)
            _startDate = value
        End Set
    End Property

    Private _endDate As Date = Date.MinValue
    Public Property EndDate() As Date
        Get
            Return _endDate
        End Get
        Set(value As Date)
            _endDate = value
        End Set
    End Property

    ''' <summary>
    ''' Empty when the parameterless constructor is used; the setter does not repeat the
    ''' constructor's empty check, so RecordOid can be set back to String.Empty.
    ''' </summary>
    Private _recordOid As String = String.Empty
    Public Property RecordOid() As String
        Get
            Return _recordOid
        End Get
        Set(value As String)
            _recordOid = value
        End Set
    End Property

    Private _subject As String = String.Empty
    Public Property Subject() As String
        Get
            Return _subject
        End Get
        Set(value As String)
            _subject = value
        End Set
    End Property

    Private _username As String = String.Empty
    Public Property UserName() As String
        Get
            Return _username
        End Get
        Set(value As String)
            _username = value
        End Set
    End Property

    Private _memo As String = String.Empty
    Public Property Memo() As String
        Get
            Return _memo
        End Get
        Set(value As String)
            _memo = value
        End Set
    End Property

    Private _confidential As Boolean = False
    Public Property Confidential() As Boolean
        Get
            Return _confidential
        End Get
        Set(value As Boolean)
            _confidential = value
        End Set
    End Property

    Private _type As String = String.Empty
    Public Property Type() As String
        Get
            Return _type
        End Get
        Set(value As String)
            _type = value
        End Set
    End Property

    Private _associated As Boolean = False
    Public Property Associated() As Boolean
        Get
            Return _associated
        End Get
        Set(value As Boolean)
            _associated = value
        End Set
    End Property

    Private _responsible As String = String.Empty
    Public Property Responsible() As String
        Get
            Return _responsible
        End Get
        Set(value As String)
            _responsible = value
        End Set
    End Property

    Private _creator As String = String.Empty
    Public Property Creator() As String
        Get
            Return _creator
        End Get
        Set(value As String)
            _creator = value
        End Set
    End Property

    Private _inbound As Boolean = False
    Public Property Inbound() As Boolean
        Get
            Return _inbound
        End Get
        Set(value As Boolean)
            _inbound = value
        End Set
    End Property

    Private _done As Boolean = False
    Public Property Done() As Boolean
        Get
            Return _done
        End Get
        Set(value As Boolean)
            _done = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves every field at its initializer, including an empty RecordOid.
    ''' </summary>
    Public Sub New()

    End Sub


    ''' <summary>
    ''' Rejects Nothing and String.Empty alike with a NullReferenceException rather than an
    ''' ArgumentException. For example, New Entry("") throws, while New Entry("x") sets RecordOid to
    ''' "x" and leaves every other field at its initializer.
    ''' </summary>
    Public Sub New(ByVal recordOid As String)
        If String.IsNullOrEmpty(recordOid) Then
            Throw New NullReferenceException("recordoid is empty")
        End If

        _recordOid = recordOid

    End Sub

End Class
