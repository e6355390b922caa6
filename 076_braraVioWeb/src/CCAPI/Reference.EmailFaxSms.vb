' Defines the XML data contracts exchanged with a remote messaging service: e-mail, fax and SMS
' payloads, SMTP relay settings, document metadata, two string-list wrappers and the reply to an
' SMS creation request. Callers fill properties, and a DataContractSerializer writes them as
' elements in the service namespace in the sequence set by each DataMember's Order. Replies are
' read back into the same types. Every class keeps incoming elements it does not recognise in
' ExtensionData, and raises PropertyChanged from a setter only when the stored value actually
' changes. Email holds its copy addresses in an ArrayOfString2, and CreateSms_Response holds a
' Result. None of the types needs calls in a particular order, since each is a plain property bag
' whose only method raises the change event.
Namespace braraVio.Web.CCAPI

    ''' <summary>
    ''' Email payload. Because DataContract is present, DataContractSerializer ignores Serializable
    ''' and writes only the DataMember properties. Serializable, OptionalField and NonSerialized
    ''' matter only when an instance passes through a formatter such as BinaryFormatter. Members
    ''' without an Order come first, sorted by name, and then members follow by ascending Order. The
    ''' wire sequence is therefore Recipient, Sender, Subject, BodyText, BodyHtml,
    ''' CopyEmailAddresses. Renaming or reordering a member changes the XML the service receives.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Runtime.Serialization.DataContractAttribute(Name:="Email", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")> _
    Public Class Email
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Holds elements from incoming XML that match no member of this class, so an object read
        ''' from the service and sent back still carries them. NonSerialized keeps it out of
        ''' formatter-based serialization, while the data contract serializer reaches it through
        ''' IExtensibleDataObject.
        ''' </summary>
        <System.NonSerializedAttribute()> _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        ''' <summary>
        ''' OptionalField lets formatter deserialization accept a stream that lacks this field,
        ''' which then stays Nothing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private RecipientField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private SenderField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private SubjectField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private BodyTextField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private BodyHtmlField As String

        ''' <summary>
        ''' List of copy addresses, whose items are written as CopyEmailAddress elements by the
        ''' ArrayOfString2 contract.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private CopyEmailAddressesField As ArrayOfString2

        ''' <summary>
        ''' The setter replaces the extension data without raising PropertyChanged, unlike every
        ''' DataMember property here; Overridable lets a derived class intercept it.
        ''' </summary>
        Public Overridable Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property

        ''' <summary>
        ''' With EmitDefaultValue false, a Recipient that is Nothing produces no element at all. An
        ''' empty string is still written as an empty element, because only Nothing is the default
        ''' for String.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)> _
        Public Property Recipient() As String
            Get
                Return Me.RecipientField
            End Get
            Set
                ' The test compares references, not text. Assigning the same interned literal
                ' again stores nothing and raises no event. A string built at runtime with
                ' identical characters is a different instance, so it is stored and
                ' PropertyChanged fires. Replacing Nothing with a value, or a value with Nothing,
                ' always counts as a change.
                If (Object.ReferenceEquals(Me.RecipientField, value) <> true) Then
                    ' The field is assigned before the event is raised, so handlers that read
                    ' Recipient already see the new value.
                    Me.RecipientField = value
                    Me.RaisePropertyChanged("Recipient")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Sender also has no Order, and it follows Recipient only because members sharing the
        ''' default order are sorted by name.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)> _
        Public Property Sender() As String
            Get
                Return Me.SenderField
            End Get
            Set
                If (Object.ReferenceEquals(Me.SenderField, value) <> true) Then
                    Me.SenderField = value
                    Me.RaisePropertyChanged("Sender")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Subject completes the unordered group; "Subject" sorts after "Sender", so it is emitted
        ''' third.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)> _
        Public Property Subject() As String
            Get
                Return Me.SubjectField
            End Get
            Set
                If (Object.ReferenceEquals(Me.SubjectField, value) <> true) Then
                    Me.SubjectField = value
                    Me.RaisePropertyChanged("Subject")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Order 3 places BodyText after the three unordered members. No member in this class uses
        ''' orders 0 to 2, and the numbers only need to ascend.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)> _
        Public Property BodyText() As String
            Get
                Return Me.BodyTextField
            End Get
            Set
                If (Object.ReferenceEquals(Me.BodyTextField, value) <> true) Then
                    Me.BodyTextField = value
                    Me.RaisePropertyChanged("BodyText")
                End If
            End Set
        End Property

        ''' <summary>
        ''' BodyHtml and BodyText are stored independently. Nothing here requires one of them or
        ''' rejects both, so both are sent when both are set.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)> _
        Public Property BodyHtml() As String
            Get
                Return Me.BodyHtmlField
            End Get
            Set
                If (Object.ReferenceEquals(Me.BodyHtmlField, value) <> true) Then
                    Me.BodyHtmlField = value
                    Me.RaisePropertyChanged("BodyHtml")
                End If
            End Set
        End Property

        ''' <summary>
        ''' If this is Nothing, the element is omitted; an empty ArrayOfString2 is written as an
        ''' empty wrapper with no CopyEmailAddress children. The setter compares references, so
        ''' adding items to the list that is already assigned raises no PropertyChanged.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)> _
        Public Property CopyEmailAddresses() As ArrayOfString2
            Get
                Return Me.CopyEmailAddressesField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CopyEmailAddressesField, value) <> true) Then
                    Me.CopyEmailAddressesField = value
                    Me.RaisePropertyChanged("CopyEmailAddresses")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Visual Basic backs this event with a hidden PropertyChangedEvent field, which
        ''' RaisePropertyChanged reads directly.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Protected so derived classes can announce changes under any property name. Handlers run
        ''' synchronously on the thread that called the setter, before that setter returns.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Copying the delegate to a local means that a handler removed on another thread,
            ' between the null test and the call, cannot make the call hit a null reference.
            Dim propertyChangedHandler As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            ' With no subscribers, no event arguments are allocated and the setter just stores the
            ' value.
            If (Not (propertyChangedHandler) Is Nothing) Then
                propertyChangedHandler(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class

    ''' <summary>
    ''' SMTP relay settings. Its value-type members are IsRequired and keep the default
    ''' EmitDefaultValue, so they are always written even at their defaults; False and 0 appear in
    ''' the XML. When a reply is read, a missing UseWebSettings, UseSmartHost, Port, Ssl or Tls
    ''' element makes the serializer throw a SerializationException. The wire sequence is
    ''' UseWebSettings, which is unordered, and then Orders 1 to 10.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Runtime.Serialization.DataContractAttribute(Name:="SmtpRelay", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")> _
    Public Class SmtpRelay
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        <System.NonSerializedAttribute()> _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        ''' <summary>
        ''' UseWebSettings and UseSmartHost are independent flags, and no code here makes one
        ''' override the other or checks them against Host.
        ''' </summary>
        Private UseWebSettingsField As Boolean

        Private UseSmartHostField As Boolean

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private HostField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private UserField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private PassField As String

        ''' <summary>
        ''' Port accepts any Integer, including 0 and negative numbers. A relay whose Port is never
        ''' set is sent with 0, because required members are always emitted.
        ''' </summary>
        Private PortField As Integer

        ''' <summary>
        ''' Ssl and Tls are stored separately, and both may be True at once, since nothing in this
        ''' class reconciles them.
        ''' </summary>
        Private SslField As Boolean

        Private TlsField As Boolean

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private ReturnToField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private ReplyToField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private SenderField As String

        Public Overridable Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property

        ''' <summary>
        ''' Having no Order puts UseWebSettings first, ahead of UseSmartHost at Order 1.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)> _
        Public Property UseWebSettings() As Boolean
            Get
                Return Me.UseWebSettingsField
            End Get
            Set
                ' Boolean.Equals compares values, so assigning True over True raises nothing. This
                ' differs from the reference test used for the string members.
                If (Me.UseWebSettingsField.Equals(value) <> true) Then
                    Me.UseWebSettingsField = value
                    Me.RaisePropertyChanged("UseWebSettings")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=1)> _
        Public Property UseSmartHost() As Boolean
            Get
                Return Me.UseSmartHostField
            End Get
            Set
                If (Me.UseSmartHostField.Equals(value) <> true) Then
                    Me.UseSmartHostField = value
                    Me.RaisePropertyChanged("UseSmartHost")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Host, User and Pass are dropped from the XML while they are Nothing. Nothing in this
        ''' class ties them to UseSmartHost, so they are sent whenever they are set.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)> _
        Public Property Host() As String
            Get
                Return Me.HostField
            End Get
            Set
                If (Object.ReferenceEquals(Me.HostField, value) <> true) Then
                    Me.HostField = value
                    Me.RaisePropertyChanged("Host")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)> _
        Public Property User() As String
            Get
                Return Me.UserField
            End Get
            Set
                If (Object.ReferenceEquals(Me.UserField, value) <> true) Then
                    Me.UserField = value
                    Me.RaisePropertyChanged("User")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)> _
        Public Property Pass() As String
            Get
                Return Me.PassField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PassField, value) <> true) Then
                    Me.PassField = value
                    Me.RaisePropertyChanged("Pass")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=5)> _
        Public Property Port() As Integer
            Get
                Return Me.PortField
            End Get
            Set
                ' Integer.Equals compares values. With Port at 100, assigning 100 again raises no
                ' event, while assigning 200 stores the value and raises PropertyChanged("Port").
                If (Me.PortField.Equals(value) <> true) Then
                    Me.PortField = value
                    Me.RaisePropertyChanged("Port")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=6)> _
        Public Property Ssl() As Boolean
            Get
                Return Me.SslField
            End Get
            Set
                If (Me.SslField.Equals(value) <> true) Then
                    Me.SslField = value
                    Me.RaisePropertyChanged("Ssl")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=7)> _
        Public Property Tls() As Boolean
            Get
                Return Me.TlsField
            End Get
            Set
                If (Me.TlsField.Equals(value) <> true) Then
                    Me.TlsField = value
                    Me.RaisePropertyChanged("Tls")
                End If
            End Set
        End Property

        ''' <summary>
        ''' ReturnTo, ReplyTo and Sender take Orders 8, 9 and 10, so they close the element in that
        ''' sequence. Each is omitted while Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=8)> _
        Public Property ReturnTo() As String
            Get
                Return Me.ReturnToField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ReturnToField, value) <> true) Then
                    Me.ReturnToField = value
                    Me.RaisePropertyChanged("ReturnTo")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=9)> _
        Public Property ReplyTo() As String
            Get
                Return Me.ReplyToField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ReplyToField, value) <> true) Then
                    Me.ReplyToField = value
                    Me.RaisePropertyChanged("ReplyTo")
                End If
            End Set
        End Property

        ''' <summary>
        ''' This Sender belongs to the relay contract; it shares its name with Email.Sender but not
        ''' its storage, so setting one does not affect the other.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=10)> _
        Public Property Sender() As String
            Get
                Return Me.SenderField
            End Get
            Set
                If (Object.ReferenceEquals(Me.SenderField, value) <> true) Then
                    Me.SenderField = value
                    Me.RaisePropertyChanged("Sender")
                End If
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChangedHandler As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChangedHandler) Is Nothing) Then
                propertyChangedHandler(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Fax payload. The wire sequence is Recipient and Sender, which are unordered and sorted by
    ''' name, then Feedback at 2, FeedbackRecipient at 3, Retries at 4 and Resolution at 5. The
    ''' three Integer members are required and always written, so a fax whose fields are never set
    ''' still sends three 0 values.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Runtime.Serialization.DataContractAttribute(Name:="Fax", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")> _
    Public Class Fax
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        <System.NonSerializedAttribute()> _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private RecipientField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private SenderField As String

        ''' <summary>
        ''' Feedback is an Integer whose values get no meaning or range check in this code; an unset
        ''' Feedback is sent as 0.
        ''' </summary>
        Private FeedbackField As Integer

        ''' <summary>
        ''' FeedbackRecipient is optional and omitted while Nothing, whatever value Feedback holds.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private FeedbackRecipientField As String

        ''' <summary>
        ''' Retries and Resolution are stored exactly as assigned; negative numbers are kept and
        ''' sent unchanged.
        ''' </summary>
        Private RetriesField As Integer

        Private ResolutionField As Integer

        Public Overridable Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)> _
        Public Property Recipient() As String
            Get
                Return Me.RecipientField
            End Get
            Set
                If (Object.ReferenceEquals(Me.RecipientField, value) <> true) Then
                    Me.RecipientField = value
                    Me.RaisePropertyChanged("Recipient")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)> _
        Public Property Sender() As String
            Get
                Return Me.SenderField
            End Get
            Set
                If (Object.ReferenceEquals(Me.SenderField, value) <> true) Then
                    Me.SenderField = value
                    Me.RaisePropertyChanged("Sender")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=2)> _
        Public Property Feedback() As Integer
            Get
                Return Me.FeedbackField
            End Get
            Set
                ' Integer comparison by value: with Feedback at 1, assigning 1 raises no event,
                ' while assigning 2 stores it and raises PropertyChanged("Feedback").
                If (Me.FeedbackField.Equals(value) <> true) Then
                    Me.FeedbackField = value
                    Me.RaisePropertyChanged("Feedback")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)> _
        Public Property FeedbackRecipient() As String
            Get
                Return Me.FeedbackRecipientField
            End Get
            Set
                If (Object.ReferenceEquals(Me.FeedbackRecipientField, value) <> true) Then
                    Me.FeedbackRecipientField = value
                    Me.RaisePropertyChanged("FeedbackRecipient")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=4)> _
        Public Property Retries() As Integer
            Get
                Return Me.RetriesField
            End Get
            Set
                If (Me.RetriesField.Equals(value) <> true) Then
                    Me.RetriesField = value
                    Me.RaisePropertyChanged("Retries")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=5)> _
        Public Property Resolution() As Integer
            Get
                Return Me.ResolutionField
            End Get
            Set
                If (Me.ResolutionField.Equals(value) <> true) Then
                    Me.ResolutionField = value
                    Me.RaisePropertyChanged("Resolution")
                End If
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChangedHandler As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChangedHandler) Is Nothing) Then
                propertyChangedHandler(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class

    ''' <summary>
    ''' SMS payload. Recipient, Sender and SenderType all lack an Order and are sorted by name,
    ''' giving Recipient, Sender, SenderType, with Message at Order 3 last. SenderType is required,
    ''' so a reply without it fails to deserialize, and an unset SenderType is sent as 0.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Runtime.Serialization.DataContractAttribute(Name:="Sms", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")> _
    Public Class Sms
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        <System.NonSerializedAttribute()> _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private RecipientField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private SenderField As String

        Private SenderTypeField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private MessageField As String

        Public Overridable Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)> _
        Public Property Recipient() As String
            Get
                Return Me.RecipientField
            End Get
            Set
                If (Object.ReferenceEquals(Me.RecipientField, value) <> true) Then
                    Me.RecipientField = value
                    Me.RaisePropertyChanged("Recipient")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)> _
        Public Property Sender() As String
            Get
                Return Me.SenderField
            End Get
            Set
                If (Object.ReferenceEquals(Me.SenderField, value) <> true) Then
                    Me.SenderField = value
                    Me.RaisePropertyChanged("Sender")
                End If
            End Set
        End Property

        ''' <summary>
        ''' SenderType is an Integer with no range check, and nothing here compares it with the
        ''' content of Sender.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)> _
        Public Property SenderType() As Integer
            Get
                Return Me.SenderTypeField
            End Get
            Set
                If (Me.SenderTypeField.Equals(value) <> true) Then
                    Me.SenderTypeField = value
                    Me.RaisePropertyChanged("SenderType")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Message is sent in full as assigned, since this class applies no length limit or
        ''' splitting, and it is omitted while Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)> _
        Public Property Message() As String
            Get
                Return Me.MessageField
            End Get
            Set
                If (Object.ReferenceEquals(Me.MessageField, value) <> true) Then
                    Me.MessageField = value
                    Me.RaisePropertyChanged("Message")
                End If
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChangedHandler As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChangedHandler) Is Nothing) Then
                propertyChangedHandler(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Document metadata. All six members are optional strings, so an instance with nothing set
    ''' serializes to an empty DocumentData element and never fails on a missing member when read.
    ''' DocumentId is unordered and goes first, followed by Orders 1 to 5.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Runtime.Serialization.DataContractAttribute(Name:="DocumentData", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")> _
    Public Class DocumentData
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        <System.NonSerializedAttribute()> _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private DocumentIdField As String

        ''' <summary>
        ''' DocumentDate is text rather than a DateTime. No parsing or format check happens here, so
        ''' whatever string is assigned is sent verbatim.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private DocumentDateField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private BatchIdField As String

        ''' <summary>
        ''' CreditorId, CustomerId and DataIdentifier are independent optional strings, and no
        ''' member requires any of the others.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private CreditorIdField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private CustomerIdField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private DataIdentifierField As String

        Public Overridable Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)> _
        Public Property DocumentId() As String
            Get
                Return Me.DocumentIdField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DocumentIdField, value) <> true) Then
                    Me.DocumentIdField = value
                    Me.RaisePropertyChanged("DocumentId")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)> _
        Public Property DocumentDate() As String
            Get
                Return Me.DocumentDateField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DocumentDateField, value) <> true) Then
                    Me.DocumentDateField = value
                    Me.RaisePropertyChanged("DocumentDate")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)> _
        Public Property BatchId() As String
            Get
                Return Me.BatchIdField
            End Get
            Set
                If (Object.ReferenceEquals(Me.BatchIdField, value) <> true) Then
                    Me.BatchIdField = value
                    Me.RaisePropertyChanged("BatchId")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)> _
        Public Property CreditorId() As String
            Get
                Return Me.CreditorIdField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CreditorIdField, value) <> true) Then
                    Me.CreditorIdField = value
                    Me.RaisePropertyChanged("CreditorId")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)> _
        Public Property CustomerId() As String
            Get
                Return Me.CustomerIdField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CustomerIdField, value) <> true) Then
                    Me.CustomerIdField = value
                    Me.RaisePropertyChanged("CustomerId")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)> _
        Public Property DataIdentifier() As String
            Get
                Return Me.DataIdentifierField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DataIdentifierField, value) <> true) Then
                    Me.DataIdentifierField = value
                    Me.RaisePropertyChanged("DataIdentifier")
                End If
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChangedHandler As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChangedHandler) Is Nothing) Then
                propertyChangedHandler(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class

    ''' <summary>
    ''' String list serialized under the name ArrayOfString1, with each item written as a Parameter
    ''' element. Item order is preserved, duplicates are kept, and a Nothing item is written as a
    ''' nil element rather than being skipped.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Runtime.Serialization.CollectionDataContractAttribute(Name:="ArrayOfString1", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", ItemName:="Parameter")> _
    Public Class ArrayOfString1
        Inherits System.Collections.Generic.List(Of String)

    End Class

    ''' <summary>
    ''' Same shape as ArrayOfString1, but each item is written as CopyEmailAddress. A separate class
    ''' is needed because the item element name is part of the contract, and a bare List(Of String)
    ''' would use the default item name "string".
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Runtime.Serialization.CollectionDataContractAttribute(Name:="ArrayOfString2", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", ItemName:="CopyEmailAddress")> _
    Public Class ArrayOfString2
        Inherits System.Collections.Generic.List(Of String)

    End Class

    ''' <summary>
    ''' Reply to an SMS creation request. Result is unordered and comes first, followed by JobId at
    ''' 1, Contingent at 2, Price at 3 and PriceVAT at 4. The three Double members are required, so
    ''' a reply lacking any of them throws a SerializationException while it is read.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Runtime.Serialization.DataContractAttribute(Name:="CreateSms_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")> _
    Public Class CreateSms_Response
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        <System.NonSerializedAttribute()> _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        ''' <summary>
        ''' Result is compared by reference in its setter, so replacing it with a distinct object
        ''' raises PropertyChanged even if that object holds the same data.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private ResultField As Result

        ''' <summary>
        ''' JobId stays Nothing when the reply carries no JobId element, because it is optional and
        ''' has no default text.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private JobIdField As String

        ''' <summary>
        ''' Contingent, Price and PriceVAT are filled only from the reply; nothing in this class
        ''' computes one from another.
        ''' </summary>
        Private ContingentField As Double

        Private PriceField As Double

        Private PriceVATField As Double

        Public Overridable Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)> _
        Public Property Result() As Result
            Get
                Return Me.ResultField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ResultField, value) <> true) Then
                    Me.ResultField = value
                    Me.RaisePropertyChanged("Result")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)> _
        Public Property JobId() As String
            Get
                Return Me.JobIdField
            End Get
            Set
                If (Object.ReferenceEquals(Me.JobIdField, value) <> true) Then
                    Me.JobIdField = value
                    Me.RaisePropertyChanged("JobId")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=2)> _
        Public Property Contingent() As Double
            Get
                Return Me.ContingentField
            End Get
            Set
                ' Double.Equals treats NaN as equal to NaN, so assigning NaN to Contingent twice
                ' raises the event only the first time. With Contingent at 5.0, assigning 5.0
                ' raises nothing, while assigning 4.5 stores it and raises
                ' PropertyChanged("Contingent").
                If (Me.ContingentField.Equals(value) <> true) Then
                    Me.ContingentField = value
                    Me.RaisePropertyChanged("Contingent")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=3)> _
        Public Property Price() As Double
            Get
                Return Me.PriceField
            End Get
            Set
                If (Me.PriceField.Equals(value) <> true) Then
                    Me.PriceField = value
                    Me.RaisePropertyChanged("Price")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=4)> _
        Public Property PriceVAT() As Double
            Get
                Return Me.PriceVATField
            End Get
            Set
                If (Me.PriceVATField.Equals(value) <> true) Then
                    Me.PriceVATField = value
                    Me.RaisePropertyChanged("PriceVAT")
                End If
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChangedHandler As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChangedHandler) Is Nothing) Then
                propertyChangedHandler(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class

End Namespace
