' Defines serializable data contracts that DataContractSerializer maps to and from the XML of a
' remote service, all in one fixed XML namespace. Settings nests a PrintSettings, whose
' Attachments list holds AttachmentSettings, and a JobSettings. Invoice, GetNotifications_Response
' with its Notification array, and GetSignature_Response carry data read back from the service.
' Each class stores values in private fields behind properties whose setters store a changed value
' and then raise PropertyChanged synchronously. Every class except the attachment list keeps
' unrecognised incoming elements in ExtensionData, so they survive a read-modify-write round trip.
' Element order on the wire follows each DataMember's Order, not declaration order.
Imports System.Runtime.Serialization

Namespace braraVio.Web.CCAPI
    
    ''' <summary>
    ''' Top-level settings container; the contract name and namespace in the attribute must match
    ''' the service's schema exactly, or DataContractSerializer will not recognise the element when
    ''' reading and will write one the service rejects. With Order values applied, the XML carries
    ''' Print first and then Job, because members without an Order come before members that have
    ''' one.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Settings", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class Settings
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Extension data is excluded from [Serializable]-style formatters by NonSerialized, so
        ''' only DataContractSerializer round-trips the unknown elements it holds.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets [Serializable]-style formatters read streams that lack this field,
        ''' leaving it Nothing instead of failing; it matches the EmitDefaultValue:=false member
        ''' below.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PrintField As PrintSettings
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private JobField As JobSettings
        
        ''' <summary>
        ''' Filled by DataContractSerializer with any elements it did not map to a member while
        ''' reading, and written back out on the next serialization; hidden from property grids by
        ''' Browsable(false). Replacing or clearing it drops those elements from later requests.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' EmitDefaultValue:=false means a Nothing Print is left out of the XML entirely rather
        ''' than written as a nil element; since it is not IsRequired, a missing Print on read
        ''' simply leaves the property Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Print() As PrintSettings
            Get
                Return Me.PrintField
            End Get
            Set
                ' Reference comparison, not value comparison: assigning the same instance is
                ' ignored, but assigning a different PrintSettings with identical contents still
                ' replaces the field and raises PropertyChanged. Changing properties on the
                ' existing nested object does not raise this event.
                If (Object.ReferenceEquals(Me.PrintField, value) <> true) Then
                    Me.PrintField = value
                    Me.RaisePropertyChanged("Print")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Order:=1 places Job after Print in the XML; changing it reorders the elements and can
        ''' break a service that validates sequence.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property Job() As JobSettings
            Get
                Return Me.JobField
            End Get
            Set
                If (Object.ReferenceEquals(Me.JobField, value) <> true) Then
                    Me.JobField = value
                    Me.RaisePropertyChanged("Job")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Declared per class rather than inherited, so each contract type owns its own handler
        ''' list.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Called only after the backing field is already updated, so handlers reading the property
        ''' see the new value. RaiseEvent does nothing when no handler is attached.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Print options for a job. On the wire the untagged members come first in alphabetical order,
    ''' Color, Duplex, Enveloping, and then ConvertTo (3), DeliverBy (4) and Attachments (5), so the
    ''' XML sequence is not the declaration order.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="PrintSettings", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class PrintSettings
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Value-type fields here carry no OptionalField, so [Serializable]-style formatters expect
        ''' them present in any stream they read.
        ''' </summary>
        Private ColorField As Boolean
        
        Private DuplexField As Boolean
        
        ''' <summary>
        ''' Enveloping, ConvertTo and DeliverBy are plain Integer codes; nothing in this class
        ''' limits their range, so any Integer is stored and sent as given.
        ''' </summary>
        Private EnvelopingField As Integer
        
        Private ConvertToField As Integer
        
        Private DeliverByField As Integer
        
        ''' <summary>
        ''' Optional list; its matching member uses EmitDefaultValue:=false, so Nothing means no
        ''' Attachments element is sent at all, which differs from sending an empty list element.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private AttachmentsField As ArrayOfAttachmentSettings
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' IsRequired:=true makes DataContractSerializer throw a SerializationException when
        ''' reading XML that lacks a Color element; a Boolean default of False is still written on
        ''' output because EmitDefaultValue stays true.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property Color() As Boolean
            Get
                Return Me.ColorField
            End Get
            Set
                ' Value comparison via Equals: setting Color to its current value neither stores
                ' anything nor raises PropertyChanged, so toggling False to False fires no event
                ' while False to True fires one.
                If (Me.ColorField.Equals(value) <> true) Then
                    Me.ColorField = value
                    Me.RaisePropertyChanged("Color")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property Duplex() As Boolean
            Get
                Return Me.DuplexField
            End Get
            Set
                If (Me.DuplexField.Equals(value) <> true) Then
                    Me.DuplexField = value
                    Me.RaisePropertyChanged("Duplex")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property Enveloping() As Integer
            Get
                Return Me.EnvelopingField
            End Get
            Set
                If (Me.EnvelopingField.Equals(value) <> true) Then
                    Me.EnvelopingField = value
                    Me.RaisePropertyChanged("Enveloping")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Order:=3 puts ConvertTo after the three alphabetically sorted untagged members; Order
        ''' values 1 and 2 are unused here, which is allowed because only relative order matters.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=3)>  _
        Public Property ConvertTo() As Integer
            Get
                Return Me.ConvertToField
            End Get
            Set
                If (Me.ConvertToField.Equals(value) <> true) Then
                    Me.ConvertToField = value
                    Me.RaisePropertyChanged("ConvertTo")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=4)>  _
        Public Property DeliverBy() As Integer
            Get
                Return Me.DeliverByField
            End Get
            Set
                If (Me.DeliverByField.Equals(value) <> true) Then
                    Me.DeliverByField = value
                    Me.RaisePropertyChanged("DeliverBy")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Serialized through ArrayOfAttachmentSettings, so each entry appears as an Attachment
        ''' child element inside this element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public Property Attachments() As ArrayOfAttachmentSettings
            Get
                Return Me.AttachmentsField
            End Get
            Set
                ' Adding to or removing from the existing list in place does not pass through this
                ' setter and raises no PropertyChanged; only assigning a different list instance
                ' does.
                If (Object.ReferenceEquals(Me.AttachmentsField, value) <> true) Then
                    Me.AttachmentsField = value
                    Me.RaisePropertyChanged("Attachments")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Same pattern as in Settings: the event fires synchronously on the thread that ran the
        ''' setter.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Job-level options. XML order is Testmode, Feedback (1), Transport (2), Paper (3),
    ''' EmailAddress (4), Telefax (5), CopyTo (6); the first four are required on read and the last
    ''' three are omitted when Nothing.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="JobSettings", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class JobSettings
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Testmode through Paper are value types with no OptionalField, so a missing element fails
        ''' deserialization both through IsRequired and for [Serializable]-style streams.
        ''' </summary>
        Private TestmodeField As Boolean
        
        Private FeedbackField As Integer
        
        Private TransportField As Integer
        
        Private PaperField As Integer
        
        ''' <summary>
        ''' Strings and the CopyTo list are reference members marked OptionalField, so an old
        ''' [Serializable]-style stream without them still reads, leaving them Nothing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EmailAddressField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TelefaxField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CopyToField As ArrayOfString
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Required Boolean; a missing Testmode element in incoming XML throws rather than
        ''' defaulting to False.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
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
        ''' Feedback, Transport and Paper are Integer codes with no validation here; the service
        ''' side decides which values are meaningful.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=1)>  _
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
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=2)>  _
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
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=3)>  _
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
        ''' A Nothing EmailAddress is not written; an empty string is not Nothing, so it is still
        ''' written as an empty element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Property EmailAddress() As String
            Get
                Return Me.EmailAddressField
            End Get
            Set
                ' Strings are compared by reference, so assigning an equal string built at runtime
                ' raises PropertyChanged even though the text is unchanged.
                If (Object.ReferenceEquals(Me.EmailAddressField, value) <> true) Then
                    Me.EmailAddressField = value
                    Me.RaisePropertyChanged("EmailAddress")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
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
        
        ''' <summary>
        ''' CopyTo uses the ArrayOfString collection contract; like Attachments, in-place edits of
        ''' that list bypass the change notification.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public Property CopyTo() As ArrayOfString
            Get
                Return Me.CopyToField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CopyToField, value) <> true) Then
                    Me.CopyToField = value
                    Me.RaisePropertyChanged("CopyTo")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Raising the event after every changed assignment lets bound views refresh field by
        ''' field; a handler that throws propagates out of the property setter.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Collection contract: DataContractSerializer writes each AttachmentSettings as an Attachment
    ''' element inside an ArrayOfAttachmentSettings element. Inheriting List gives the usual Add,
    ''' Remove and indexing, but the list implements neither IExtensibleDataObject nor
    ''' INotifyPropertyChanged, so unknown child content is not preserved and membership changes
    ''' raise no events.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.CollectionDataContractAttribute(Name:="ArrayOfAttachmentSettings", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", ItemName:="Attachment")>  _
    Public Class ArrayOfAttachmentSettings
        Inherits System.Collections.Generic.List(Of AttachmentSettings)
        
    End Class
    
    ''' <summary>
    ''' One attachment entry; XML order is Id then Mode, both untagged and sorted alphabetically.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="AttachmentSettings", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class AttachmentSettings
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Id is optional and dropped from the XML when Nothing, while Mode below is required on
        ''' read.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IdField As String
        
        Private ModeField As Integer
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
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
        
        ''' <summary>
        ''' Required Integer code; zero is still written on output because EmitDefaultValue is left
        ''' at its default.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property Mode() As Integer
            Get
                Return Me.ModeField
            End Get
            Set
                If (Me.ModeField.Equals(value) <> true) Then
                    Me.ModeField = value
                    Me.RaisePropertyChanged("Mode")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Invoice data read from the service. XML order is InvoiceNumber, CreatedAt (1) and then the
    ''' Invoice element (2) holding the byte content.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Invoice", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class Invoice
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private InvoiceNumberField As String
        
        ''' <summary>
        ''' CreatedAt is a Date value; DataContractSerializer writes its Kind as part of the text
        ''' form, so Utc, Local and Unspecified values serialize differently.
        ''' </summary>
        Private CreatedAtField As Date
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private InvoiceMemberField() As Byte
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property InvoiceNumber() As String
            Get
                Return Me.InvoiceNumberField
            End Get
            Set
                If (Object.ReferenceEquals(Me.InvoiceNumberField, value) <> true) Then
                    Me.InvoiceNumberField = value
                    Me.RaisePropertyChanged("InvoiceNumber")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Required on read, so an Invoice element without CreatedAt fails deserialization.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=1)>  _
        Public Property CreatedAt() As Date
            Get
                Return Me.CreatedAtField
            End Get
            Set
                ' Date.Equals compares ticks only and ignores Kind, so assigning the same instant
                ' with a different Kind is treated as no change: the old Kind is kept and no event
                ' fires.
                If (Me.CreatedAtField.Equals(value) <> true) Then
                    Me.CreatedAtField = value
                    Me.RaisePropertyChanged("CreatedAt")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' The XML element is named Invoice, not InvoiceMember; renaming the property is safe only
        ''' while Name:="Invoice" stays. The byte array travels as base64 text and is dropped when
        ''' Nothing. The setter compares array references, so editing bytes in place raises nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Name:="Invoice", EmitDefaultValue:=false, Order:=2)>  _
        Public Property InvoiceMember() As Byte()
            Get
                Return Me.InvoiceMemberField
            End Get
            Set
                If (Object.ReferenceEquals(Me.InvoiceMemberField, value) <> true) Then
                    Me.InvoiceMemberField = value
                    Me.RaisePropertyChanged("InvoiceMember")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Response to a notifications query. XML order is Result, Count (1) and Notifications (2);
    ''' Result and Notifications may be absent, Count may not.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GetNotifications_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class GetNotifications_Response
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ResultField As Result
        
        ''' <summary>
        ''' Count is a separate required Integer and is not derived from the Notifications array
        ''' here, so its value and the array length can differ; for example Count 3 can arrive with
        ''' Notifications left Nothing.
        ''' </summary>
        Private CountField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NotificationsField() As Notification
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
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
        ''' A missing Count element makes the whole response fail to deserialize, even when Result
        ''' is present.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=1)>  _
        Public Property Count() As Integer
            Get
                Return Me.CountField
            End Get
            Set
                If (Me.CountField.Equals(value) <> true) Then
                    Me.CountField = value
                    Me.RaisePropertyChanged("Count")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Plain array rather than a collection contract, so each Notification is written under the
        ''' serializer's default item name. When no element arrives the property stays Nothing, not
        ''' an empty array, so callers must check for Nothing before iterating.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property Notifications() As Notification()
            Get
                Return Me.NotificationsField
            End Get
            Set
                If (Object.ReferenceEquals(Me.NotificationsField, value) <> true) Then
                    Me.NotificationsField = value
                    Me.RaisePropertyChanged("Notifications")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' A single notification. XML order is CreatedAt, JobId and Message (untagged, alphabetical),
    ''' then Description (3), Type (4), Priority (5) and Method (6).
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Notification", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class Notification
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Value-type fields CreatedAt, Type, Priority and Method are required on read; the three
        ''' string fields are optional.
        ''' </summary>
        Private CreatedAtField As Date
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private JobIdField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private MessageField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DescriptionField As String
        
        ''' <summary>
        ''' Type, Priority and Method are stored as raw Integer codes with no mapping or range check
        ''' in this class.
        ''' </summary>
        Private TypeField As Integer
        
        Private PriorityField As Integer
        
        Private MethodField As Integer
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Required Date; the same Kind-insensitive change check as Invoice.CreatedAt applies in
        ''' the setter.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property CreatedAt() As Date
            Get
                Return Me.CreatedAtField
            End Get
            Set
                ' Because Equals ignores Kind, a Local value replaced by a Utc value with equal
                ' ticks leaves the Local value stored.
                If (Me.CreatedAtField.Equals(value) <> true) Then
                    Me.CreatedAtField = value
                    Me.RaisePropertyChanged("CreatedAt")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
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
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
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
        
        ''' <summary>
        ''' Order:=3 keeps Description after the three untagged members even though it is declared
        ''' next to them.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Property Description() As String
            Get
                Return Me.DescriptionField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DescriptionField, value) <> true) Then
                    Me.DescriptionField = value
                    Me.RaisePropertyChanged("Description")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=4)>  _
        Public Property Type() As Integer
            Get
                Return Me.TypeField
            End Get
            Set
                If (Me.TypeField.Equals(value) <> true) Then
                    Me.TypeField = value
                    Me.RaisePropertyChanged("Type")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=5)>  _
        Public Property Priority() As Integer
            Get
                Return Me.PriorityField
            End Get
            Set
                If (Me.PriorityField.Equals(value) <> true) Then
                    Me.PriorityField = value
                    Me.RaisePropertyChanged("Priority")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=6)>  _
        Public Property Method() As Integer
            Get
                Return Me.MethodField
            End Get
            Set
                If (Me.MethodField.Equals(value) <> true) Then
                    Me.MethodField = value
                    Me.RaisePropertyChanged("Method")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Response to a signature query. Both members lack an Order, so they are written in
    ''' alphabetical order, Result then Signature, and either may be absent.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GetSignature_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class GetSignature_Response
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ResultField As Result
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private SignatureField As SignatureImage
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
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
        ''' Absent Signature leaves the property Nothing; callers need to test Result or Signature
        ''' for Nothing before using them.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Signature() As SignatureImage
            Get
                Return Me.SignatureField
            End Get
            Set
                If (Object.ReferenceEquals(Me.SignatureField, value) <> true) Then
                    Me.SignatureField = value
                    Me.RaisePropertyChanged("Signature")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Same notification helper as in every other contract class here, repeated per class
        ''' because no shared base type exists.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
End Namespace
