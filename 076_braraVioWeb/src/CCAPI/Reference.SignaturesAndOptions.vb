' Defines the XML data contracts for exchanging signature images, authentication check results and
' delivery options with a remote service, so that DataContractSerializer can map each class to and
' from elements in one fixed XML namespace. Each class except the list type follows the same
' pattern: a private backing field per member, and a public data-member property whose setter
' stores a new value and raises PropertyChanged only when it differs. The same classes also have
' an ExtensionData slot that keeps unknown incoming elements and writes them back out on
' re-serialization. GetSignatures_Response nests a list of SignatureImage, and CheckAuth_Response
' carries an array of UserGroup. Options aggregates SignCredentials and FeedbackRecipients with
' other contract types and required scalar switches.
Option Strict On
Option Explicit On


Imports System.Runtime.Serialization

Namespace braraVio.Web.CCAPI
    
    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these accessors. The DataContract Name and
    ''' Namespace fix the XML type this class maps to, so renaming the VB class leaves the wire
    ''' format unchanged, but editing either attribute value breaks compatibility with the service.
    ''' Serializable also lets field-based serializers such as BinaryFormatter handle the class
    ''' through its fields instead of its properties.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="SignatureImage", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
     System.SerializableAttribute()>  _
    Public Class SignatureImage
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Holds elements from incoming XML that match no data member of this class. NonSerialized
        ''' keeps it out of field-based binary serialization, so only DataContractSerializer
        ''' round-trips it, through the ExtensionData property.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets field-based deserialization accept a stream that lacks this field,
        ''' leaving it Nothing; the value-type CreatedAtField below carries no such mark.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IdField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ImageField As Byte()
        
        ''' <summary>
        ''' Holds the default Date value until assigned; because CreatedAt is required, that default
        ''' is what gets written if the caller never sets it.
        ''' </summary>
        Private CreatedAtField As Date
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private GroupIdField As String
        
        ''' <summary>
        ''' DataContractSerializer stores unmatched elements here on read and emits them again on
        ''' write, so an object that is read and then resent keeps data this contract does not
        ''' describe. Unlike the other setters, this one raises no PropertyChanged.
        ''' </summary>
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' EmitDefaultValue false drops the element entirely when Id is Nothing instead of writing
        ''' a nil element. Members without Order are written first, alphabetically, so Id and Name
        ''' precede every ordered member.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Id() As String
            Get
                Return Me.IdField
            End Get
            Set
                ' ReferenceEquals compares instances, not text: assigning a different String with
                ' equal contents still stores it and raises PropertyChanged, while reassigning the
                ' same instance, or Nothing over Nothing, does nothing.
                If (Object.ReferenceEquals(Me.IdField, value) <> true) Then
                    Me.IdField = value
                    Me.RaisePropertyChanged("Id")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Name() As String
            Get
                Return Me.NameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.NameField, value) <> true) Then
                    Me.NameField = value
                    Me.RaisePropertyChanged("Name")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Order 2 places Image after the unordered Id and Name, giving the element sequence Id,
        ''' Name, Image, CreatedAt, GroupId. DataContractSerializer writes the byte array as base64
        ''' text.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property Image() As Byte()
            Get
                Return Me.ImageField
            End Get
            Set
                ' Only assigning a different array notifies; changing bytes in place through the
                ' getter alters the stored image without raising PropertyChanged.
                If (Object.ReferenceEquals(Me.ImageField, value) <> true) Then
                    Me.ImageField = value
                    Me.RaisePropertyChanged("Image")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' IsRequired makes deserialization throw a SerializationException when the element is
        ''' missing, and the member is always written, even at its default value.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=3)>  _
        Public Property CreatedAt() As Date
            Get
                Return Me.CreatedAtField
            End Get
            Set
                ' Value types are compared with Equals, and Date.Equals compares ticks only, so
                ' assigning the same moment with a different Kind neither notifies nor replaces
                ' the stored value, which keeps its old Kind.
                If (Me.CreatedAtField.Equals(value) <> true) Then
                    Me.CreatedAtField = value
                    Me.RaisePropertyChanged("CreatedAt")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Order 4 makes GroupId the last element of a SignatureImage; it is left out when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Property GroupId() As String
            Get
                Return Me.GroupIdField
            End Get
            Set
                If (Object.ReferenceEquals(Me.GroupIdField, value) <> true) Then
                    Me.GroupIdField = value
                    Me.RaisePropertyChanged("GroupId")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Handlers run synchronously inside the setter after the field has been assigned, so a
        ''' handler that reads the property sees the new value.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Protected so a derived class can notify for its own members. VB's RaiseEvent does
        ''' nothing when no handler is attached, so setters need no null check.
        ''' DataContractSerializer assigns data members through these setters during
        ''' deserialization, which raises the event for each value that differs from its initial
        ''' one.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Response wrapper for a signature query. Result and Signatures are both optional and omitted
    ''' when Nothing, so a caller must check each for Nothing before use.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GetSignatures_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
     System.SerializableAttribute()>  _
    Public Class GetSignatures_Response
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ResultField As Result
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private SignaturesField As ArrayOfSignatureImage
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Neither member has an Order, so they are written alphabetically: Result, then
        ''' Signatures.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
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
        
        ''' <summary>
        ''' An empty Signatures element deserializes to an empty ArrayOfSignatureImage, while an
        ''' absent element leaves the property Nothing; callers need to handle both cases.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Signatures() As ArrayOfSignatureImage
            Get
                Return Me.SignaturesField
            End Get
            Set
                ' Adding or removing items on the existing list never raises PropertyChanged; only
                ' replacing the list reference is detected.
                If (Object.ReferenceEquals(Me.SignaturesField, value) <> true) Then
                    Me.SignaturesField = value
                    Me.RaisePropertyChanged("Signatures")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Sends this response object as the sender, so one handler attached to several instances
        ''' can tell them apart.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' CollectionDataContract turns this List subclass into a repeating XML element whose children
    ''' are each named Signature and hold one SignatureImage, written in list order. Inheriting List
    ''' supplies Add, Count and indexing with no extra code, but none of those operations raises any
    ''' change notification.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.CollectionDataContractAttribute(Name:="ArrayOfSignatureImage", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", ItemName:="Signature"),  _
     System.SerializableAttribute()>  _
    Public Class ArrayOfSignatureImage
        Inherits System.Collections.Generic.List(Of SignatureImage)
        
    End Class
    
    ''' <summary>
    ''' Result of an authentication check. Flags and IsAccountAdministrator are required, so a
    ''' response missing either fails deserialization, while UserGroups and Result are optional and
    ''' may come back as Nothing.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="CheckAuth_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
     System.SerializableAttribute()>  _
    Public Class CheckAuth_Response
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' These classes do not interpret the Integer; it is stored and sent as a whole and is 0
        ''' until set.
        ''' </summary>
        Private FlagsField As Integer
        
        Private IsAccountAdministratorField As Boolean
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private UserGroupsField() As UserGroup
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ResultField As Result
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Flags, IsAccountAdministrator and UserGroups have no Order and are written first in that
        ''' alphabetical order, followed by Result at Order 3.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property Flags() As Integer
            Get
                Return Me.FlagsField
            End Get
            Set
                If (Me.FlagsField.Equals(value) <> true) Then
                    Me.FlagsField = value
                    Me.RaisePropertyChanged("Flags")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property IsAccountAdministrator() As Boolean
            Get
                Return Me.IsAccountAdministratorField
            End Get
            Set
                ' A Boolean compare means setting True twice raises the event only on the first
                ' change from False.
                If (Me.IsAccountAdministratorField.Equals(value) <> true) Then
                    Me.IsAccountAdministratorField = value
                    Me.RaisePropertyChanged("IsAccountAdministrator")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' A plain array rather than a collection contract, so its child elements take their names
        ''' from the UserGroup contract name. Replacing an element inside the array raises no
        ''' notification.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property UserGroups() As UserGroup()
            Get
                Return Me.UserGroupsField
            End Get
            Set
                If (Object.ReferenceEquals(Me.UserGroupsField, value) <> true) Then
                    Me.UserGroupsField = value
                    Me.RaisePropertyChanged("UserGroups")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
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
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' One entry of CheckAuth_Response.UserGroups. Id and Title are both optional strings, omitted
    ''' from output when Nothing and written alphabetically, Id before Title.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="UserGroup", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
     System.SerializableAttribute()>  _
    Public Class UserGroup
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IdField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TitleField As String
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Id() As String
            Get
                Return Me.IdField
            End Get
            Set
                If (Object.ReferenceEquals(Me.IdField, value) <> true) Then
                    Me.IdField = value
                    Me.RaisePropertyChanged("Id")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Title() As String
            Get
                Return Me.TitleField
            End Get
            Set
                If (Object.ReferenceEquals(Me.TitleField, value) <> true) Then
                    Me.TitleField = value
                    Me.RaisePropertyChanged("Title")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Same notification pattern as the other contracts: the literal property name passed by
        ''' each setter is what listeners receive.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Request-side settings in one contract: nested objects for credentials, feedback targets and
    ''' channel settings, plus scalar switches. Every Boolean, Integer and Date member is
    ''' IsRequired, so it is always sent, as False, 0 or the default Date when never set. Every
    ''' reference member is sent only when not Nothing.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Options", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
     System.SerializableAttribute()>  _
    Public Class Options
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' ParamListField is typed ArrayOfString1 and ApproveByField ArrayOfString; these are
        ''' distinct contract types and cannot be swapped.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ParamListField As ArrayOfString1
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private SignCredentialsField As SignCredentials
        
        ''' <summary>
        ''' Value-type fields here carry no OptionalField mark, so field-based deserialization
        ''' expects them in the stream.
        ''' </summary>
        Private TimeToDeliverField As Date
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ClientTransactionIdField As String
        
        Private TestmodeField As Boolean
        
        Private FeedbackField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private FeedbackRecipientsField As FeedbackRecipients
        
        Private TransportField As Integer
        
        Private PaperField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EmailField As Email
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private SmtpField As SmtpRelay
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private FaxField As Fax
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private SmsField As Sms
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DocumentDataField As DocumentData
        
        Private TackAttachmentsField As Boolean
        
        Private ApproveField As Boolean
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ApproveByField As ArrayOfString
        
        Private IgnoreConsolidatedConsignmentField As Boolean
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The three unordered members are written first, alphabetically: ParamList,
        ''' SignCredentials, TimeToDeliver. ClientTransactionId follows at Order 3, and the
        ''' remaining members run in increasing Order up to IgnoreConsolidatedConsignment at 17,
        ''' with no two sharing a number.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property ParamList() As ArrayOfString1
            Get
                Return Me.ParamListField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ParamListField, value) <> true) Then
                    Me.ParamListField = value
                    Me.RaisePropertyChanged("ParamList")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property SignCredentials() As SignCredentials
            Get
                Return Me.SignCredentialsField
            End Get
            Set
                If (Object.ReferenceEquals(Me.SignCredentialsField, value) <> true) Then
                    Me.SignCredentialsField = value
                    Me.RaisePropertyChanged("SignCredentials")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' An Options instance that was never given a TimeToDeliver still sends this element,
        ''' carrying the default Date value rather than omitting it.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property TimeToDeliver() As Date
            Get
                Return Me.TimeToDeliverField
            End Get
            Set
                If (Me.TimeToDeliverField.Equals(value) <> true) Then
                    Me.TimeToDeliverField = value
                    Me.RaisePropertyChanged("TimeToDeliver")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' DataContractSerializer sorts by Order and then by name, so Order 3 here places this
        ''' member directly after the three unordered ones.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Property ClientTransactionId() As String
            Get
                Return Me.ClientTransactionIdField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ClientTransactionIdField, value) <> true) Then
                    Me.ClientTransactionIdField = value
                    Me.RaisePropertyChanged("ClientTransactionId")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=4)>  _
        Public Property Testmode() As Boolean
            Get
                Return Me.TestmodeField
            End Get
            Set
                If (Me.TestmodeField.Equals(value) <> true) Then
                    Me.TestmodeField = value
                    Me.RaisePropertyChanged("Testmode")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' The setter enforces no range, so any Integer, including negatives, is stored and sent as
        ''' given.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=5)>  _
        Public Property Feedback() As Integer
            Get
                Return Me.FeedbackField
            End Get
            Set
                If (Me.FeedbackField.Equals(value) <> true) Then
                    Me.FeedbackField = value
                    Me.RaisePropertyChanged("Feedback")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Optional nested object written at Order 6, between Feedback and Transport, only when it
        ''' is not Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public Property FeedbackRecipients() As FeedbackRecipients
            Get
                Return Me.FeedbackRecipientsField
            End Get
            Set
                If (Object.ReferenceEquals(Me.FeedbackRecipientsField, value) <> true) Then
                    Me.FeedbackRecipientsField = value
                    Me.RaisePropertyChanged("FeedbackRecipients")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Like Feedback and Paper, a required Integer whose values are not checked or interpreted
        ''' by this class.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=7)>  _
        Public Property Transport() As Integer
            Get
                Return Me.TransportField
            End Get
            Set
                If (Me.TransportField.Equals(value) <> true) Then
                    Me.TransportField = value
                    Me.RaisePropertyChanged("Transport")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=8)>  _
        Public Property Paper() As Integer
            Get
                Return Me.PaperField
            End Get
            Set
                If (Me.PaperField.Equals(value) <> true) Then
                    Me.PaperField = value
                    Me.RaisePropertyChanged("Paper")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Email, Smtp, Fax and Sms occupy Orders 9 to 12, and each is omitted when Nothing, so any
        ''' subset of them can be sent. This class does not relate their presence to Transport or to
        ''' any other member.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=9)>  _
        Public Property Email() As Email
            Get
                Return Me.EmailField
            End Get
            Set
                If (Object.ReferenceEquals(Me.EmailField, value) <> true) Then
                    Me.EmailField = value
                    Me.RaisePropertyChanged("Email")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=10)>  _
        Public Property Smtp() As SmtpRelay
            Get
                Return Me.SmtpField
            End Get
            Set
                If (Object.ReferenceEquals(Me.SmtpField, value) <> true) Then
                    Me.SmtpField = value
                    Me.RaisePropertyChanged("Smtp")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=11)>  _
        Public Property Fax() As Fax
            Get
                Return Me.FaxField
            End Get
            Set
                If (Object.ReferenceEquals(Me.FaxField, value) <> true) Then
                    Me.FaxField = value
                    Me.RaisePropertyChanged("Fax")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=12)>  _
        Public Property Sms() As Sms
            Get
                Return Me.SmsField
            End Get
            Set
                If (Object.ReferenceEquals(Me.SmsField, value) <> true) Then
                    Me.SmsField = value
                    Me.RaisePropertyChanged("Sms")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Optional nested object at Order 13, written after the four channel members when set.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=13)>  _
        Public Property DocumentData() As DocumentData
            Get
                Return Me.DocumentDataField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DocumentDataField, value) <> true) Then
                    Me.DocumentDataField = value
                    Me.RaisePropertyChanged("DocumentData")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=14)>  _
        Public Property TackAttachments() As Boolean
            Get
                Return Me.TackAttachmentsField
            End Get
            Set
                If (Me.TackAttachmentsField.Equals(value) <> true) Then
                    Me.TackAttachmentsField = value
                    Me.RaisePropertyChanged("TackAttachments")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Approve and ApproveBy are independent members: changing Approve neither clears nor
        ''' requires ApproveBy.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=15)>  _
        Public Property Approve() As Boolean
            Get
                Return Me.ApproveField
            End Get
            Set
                If (Me.ApproveField.Equals(value) <> true) Then
                    Me.ApproveField = value
                    Me.RaisePropertyChanged("Approve")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Replacing the list notifies, but adding entries to the existing ApproveBy list does not.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=16)>  _
        Public Property ApproveBy() As ArrayOfString
            Get
                Return Me.ApproveByField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ApproveByField, value) <> true) Then
                    Me.ApproveByField = value
                    Me.RaisePropertyChanged("ApproveBy")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' At Order 17 this is the last element written for an Options instance and is always
        ''' present.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=17)>  _
        Public Property IgnoreConsolidatedConsignment() As Boolean
            Get
                Return Me.IgnoreConsolidatedConsignmentField
            End Get
            Set
                If (Me.IgnoreConsolidatedConsignmentField.Equals(value) <> true) Then
                    Me.IgnoreConsolidatedConsignmentField = value
                    Me.RaisePropertyChanged("IgnoreConsolidatedConsignment")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Each setter in Options passes its own name as a literal String, so renaming a property
        ''' also requires changing that literal, or listeners keyed on the name stop matching.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Credential container nested in Options.SignCredentials. Password and Username are unordered
    ''' and written first alphabetically, each only when not Nothing, followed by the required
    ''' UseWebSettings at Order 2.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="SignCredentials", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
     System.SerializableAttribute()>  _
    Public Class SignCredentials
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PasswordField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private UsernameField As String
        
        Private UseWebSettingsField As Boolean
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Omitted from output only when Nothing; an empty String is not Nothing and is still
        ''' written as an empty element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Password() As String
            Get
                Return Me.PasswordField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PasswordField, value) <> true) Then
                    Me.PasswordField = value
                    Me.RaisePropertyChanged("Password")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Username() As String
            Get
                Return Me.UsernameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.UsernameField, value) <> true) Then
                    Me.UsernameField = value
                    Me.RaisePropertyChanged("Username")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Always written, as False when never set, and a response lacking it fails
        ''' deserialization.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=2)>  _
        Public Property UseWebSettings() As Boolean
            Get
                Return Me.UseWebSettingsField
            End Get
            Set
                If (Me.UseWebSettingsField.Equals(value) <> true) Then
                    Me.UseWebSettingsField = value
                    Me.RaisePropertyChanged("UseWebSettings")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Groups optional destination strings for feedback. Each member is written only when set, in
    ''' the order Sms (unordered, so first), PostbackUrl, Email, Telefax.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="FeedbackRecipients", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
     System.SerializableAttribute()>  _
    Public Class FeedbackRecipients
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private SmsField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PostbackUrlField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EmailField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TelefaxField As String
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Declared without Order, so it precedes PostbackUrl at Order 1 even though it would
        ''' follow it alphabetically.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Sms() As String
            Get
                Return Me.SmsField
            End Get
            Set
                If (Object.ReferenceEquals(Me.SmsField, value) <> true) Then
                    Me.SmsField = value
                    Me.RaisePropertyChanged("Sms")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Stored as a plain String; the setter neither parses nor checks the format before storing
        ''' or sending it.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property PostbackUrl() As String
            Get
                Return Me.PostbackUrlField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PostbackUrlField, value) <> true) Then
                    Me.PostbackUrlField = value
                    Me.RaisePropertyChanged("PostbackUrl")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property Email() As String
            Get
                Return Me.EmailField
            End Get
            Set
                If (Object.ReferenceEquals(Me.EmailField, value) <> true) Then
                    Me.EmailField = value
                    Me.RaisePropertyChanged("Email")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Property Telefax() As String
            Get
                Return Me.TelefaxField
            End Get
            Set
                If (Object.ReferenceEquals(Me.TelefaxField, value) <> true) Then
                    Me.TelefaxField = value
                    Me.RaisePropertyChanged("Telefax")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' If a handler throws, the exception propagates out of the property setter after the
        ''' backing field has already been updated.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
End Namespace
