
''' <summary>
''' Holds the details of one phone call for COM clients, which can only read them through the public
''' read-only properties. Code inside the same assembly fills the object through the Friend EX_
''' properties, which are hidden from COM. Each EX_ property reads and writes the same private field
''' as its public counterpart, so a value set through an EX_ property shows at once through the
''' matching public property. The EX_ fields that have no public property hold keys, database
''' indices and insert, update and remove flags that COM clients never see.
''' </summary>
<ComClass()> _
Public Class TheCall
	Private mBeginTime As Date
	Private mCallerName As String
	Private mCharges As Decimal = 0
	Private mChargeUnits As String
	Private mConnectedTime As TimeSpan

	Private mExternalPhoneNo As String
	Private mInbound As Boolean
	''' <summary>
	''' Stored as Long but exposed by Index as Integer, so values outside the Integer range cannot
	''' be read through Index.
	''' </summary>
	Private mIndex As Long = 0
	Private mInternalName As String
	Private mInternalPhoneNo As String
	Private mNoteBody As String
	Private mNoteTitle As String
	Private mOutbound As Boolean
	''' <summary>
	''' Kept as the enum type internally; State and EX_State convert it to and from plain numbers
	''' for callers.
	''' </summary>
	Private mState As PeldeVexCallStateEnum
	Private mIsSaved As Boolean
	''' <summary>
	''' The EX_ fields from here on are plain Friend fields with no public property, so only code in
	''' the same assembly can read or change them.
	''' </summary>
	<System.Runtime.InteropServices.ComVisible(False)> _
	Friend EX_PhoneKey As String
	<System.Runtime.InteropServices.ComVisible(False)> _
	Friend EX_ActiveListKey As String
	<System.Runtime.InteropServices.ComVisible(False)> _
	Friend EX_ProtocolListKey As String
	<System.Runtime.InteropServices.ComVisible(False)> _
	Friend EX_ListViewKey As String
	<System.Runtime.InteropServices.ComVisible(False)> _
	Friend EX_IconIndex As String
	<System.Runtime.InteropServices.ComVisible(False)> _
	Friend EX_WasConnected As Boolean
	<System.Runtime.InteropServices.ComVisible(False)> _
	Friend EX_User As String
	<System.Runtime.InteropServices.ComVisible(False)> _
	Friend EX_SqlInsert As Boolean
	<System.Runtime.InteropServices.ComVisible(False)> _
	Friend EX_SqlUpdate As Boolean
	<System.Runtime.InteropServices.ComVisible(False)> _
	Friend EX_SqlRemove As Boolean
	<System.Runtime.InteropServices.ComVisible(False)> _
	Friend EX_LocalDbIndex As String
	<System.Runtime.InteropServices.ComVisible(False)> _
	Friend EX_ServerDbIndex As String

	Public ReadOnly Property BeginTime() As Date
		Get
			Return mBeginTime
		End Get
	End Property

	Public ReadOnly Property CallerName() As String
		Get
			Return mCallerName
		End Get
	End Property

	''' <summary>
	''' Declared as Object, so the Decimal in mCharges is boxed and a COM client receives it as a
	''' Variant.
	''' </summary>
	Public ReadOnly Property Charges() As Object
		Get
			Return mCharges
		End Get
	End Property

	Public ReadOnly Property ChargeUnits() As String
		Get
			Return mChargeUnits
		End Get
	End Property

	Public ReadOnly Property ConnectedTime() As TimeSpan
		Get
			Return mConnectedTime
		End Get
	End Property

	Public ReadOnly Property ExternalPhoneNo() As String
		Get
			Return mExternalPhoneNo
		End Get
	End Property

	Public ReadOnly Property Inbound() As Boolean
		Get
			Return mInbound
		End Get
	End Property

	''' <summary>
	''' CInt narrows mIndex and throws an OverflowException when it is outside the Integer range.
	''' For example, an EX_Index of 2147483648 makes this getter fail, while 2147483647 is returned
	''' unchanged.
	''' </summary>
	Public ReadOnly Property Index() As Integer
		Get
			Return CInt(mIndex)
		End Get
	End Property

	Public ReadOnly Property InternalName() As String
		Get
			Return mInternalName
		End Get
	End Property

	Public ReadOnly Property InternalPhoneNo() As String
		Get
			Return mInternalPhoneNo
		End Get
	End Property

	Public ReadOnly Property NoteBody() As String
		Get
			Return mNoteBody
		End Get
	End Property

	Public ReadOnly Property NoteTitle() As String
		Get
			Return mNoteTitle
		End Get
	End Property

	Public ReadOnly Property Outbound() As Boolean
		Get
			Return mOutbound
		End Get
	End Property

	''' <summary>
	''' Returns the numeric value of the enum rather than the enum itself, so COM clients see a
	''' plain Integer.
	''' </summary>
	Public ReadOnly Property State() As Integer
		Get
			Return CInt(mState)
		End Get
	End Property
	''' <summary>
	''' The EX_ properties from here on are the write path for the fields behind the public
	''' read-only properties. Setting EX_BeginTime, for example, changes what BeginTime returns.
	''' </summary>
	<System.Runtime.InteropServices.ComVisible(False)> _
	Friend Property EX_BeginTime() As Date
		Get
			Return mBeginTime
		End Get
		Set(ByVal Value As Date)
			mBeginTime = Value
		End Set
	End Property
	<System.Runtime.InteropServices.ComVisible(False)> _
	Friend Property EX_CallerName() As String
		Get
			Return mCallerName
		End Get
		Set(ByVal Value As String)
			mCallerName = Value
		End Set
	End Property
	<System.Runtime.InteropServices.ComVisible(False)> _
	Friend Property EX_Charges() As Decimal
		Get
			Return mCharges
		End Get
		Set(ByVal Value As Decimal)
			mCharges = Value
		End Set
	End Property
	<System.Runtime.InteropServices.ComVisible(False)> _
	Friend Property EX_ChargeUnits() As String
		Get
			Return mChargeUnits
		End Get
		Set(ByVal Value As String)
			mChargeUnits = Value
		End Set
	End Property
	<System.Runtime.InteropServices.ComVisible(False)> _
	Friend Property EX_ConnectedTime() As TimeSpan
		Get
			Return mConnectedTime
		End Get
		Set(ByVal Value As TimeSpan)
			mConnectedTime = Value
		End Set
	End Property
	<System.Runtime.InteropServices.ComVisible(False)> _
	Friend Property EX_ExternalPhoneNo() As String
		Get
			Return mExternalPhoneNo
		End Get
		Set(ByVal Value As String)
			mExternalPhoneNo = Value
		End Set
	End Property
	<System.Runtime.InteropServices.ComVisible(False)> _
	Friend Property EX_Inbound() As Boolean
		Get
			Return mInbound
		End Get
		Set(ByVal Value As Boolean)
			mInbound = Value
		End Set
	End Property
	''' <summary>
	''' Accepts and returns the full Long range, unlike Index, which narrows to Integer.
	''' </summary>
	<System.Runtime.InteropServices.ComVisible(False)> _
	Friend Property EX_Index() As Long
		Get
			Return mIndex
		End Get
		Set(ByVal Value As Long)
			mIndex = Value
		End Set
	End Property
	<System.Runtime.InteropServices.ComVisible(False)> _
	Friend Property EX_InternalName() As String
		Get
			Return mInternalName
		End Get
		Set(ByVal Value As String)
			mInternalName = Value
		End Set
	End Property
	<System.Runtime.InteropServices.ComVisible(False)> _
	Friend Property EX_InternalPhoneNo() As String
		Get
			Return mInternalPhoneNo
		End Get
		Set(ByVal Value As String)
			mInternalPhoneNo = Value
		End Set
	End Property
	<System.Runtime.InteropServices.ComVisible(False)> _
	Friend Property EX_NoteBody() As String
		Get
			Return mNoteBody
		End Get
		Set(ByVal Value As String)
			mNoteBody = Value
		End Set
	End Property
	<System.Runtime.InteropServices.ComVisible(False)> _
	Friend Property EX_NoteTitle() As String
		Get
			Return mNoteTitle
		End Get
		Set(ByVal Value As String)
			mNoteTitle = Value
		End Set
	End Property
	<System.Runtime.InteropServices.ComVisible(False)> _
	Friend Property EX_Outbound() As Boolean
		Get
			Return mOutbound
		End Get
		Set(ByVal Value As Boolean)
			mOutbound = Value
		End Set
	End Property
	''' <summary>
	''' Takes a Long, while State returns an Integer.
	''' </summary>
	<System.Runtime.InteropServices.ComVisible(False)> _
	Friend Property EX_State() As Long
		Get
			Return CInt(mState)
		End Get
		Set(ByVal Value As Long)
			' CInt narrows first, so a value outside the Integer range throws an OverflowException
			' before the cast. An in-range number with no matching enum member is still stored,
			' because CType to an enum does not check membership.
			mState = CType(CInt(Value), PeldeVexCallStateEnum)
		End Set
	End Property
	''' <summary>
	''' The only way to read or set mIsSaved, since no public property exposes it.
	''' </summary>
	<System.Runtime.InteropServices.ComVisible(False)> _
	Friend Property EX_IsSaved() As Boolean
		Get
			Return mIsSaved
		End Get
		Set(ByVal Value As Boolean)
			mIsSaved = Value
		End Set
	End Property


End Class
