' Defines the reply messages of a remote job service and the list types that carry their repeated
' elements: attachment previews and downloads, job creation, available attachment methods and job
' listings. Each reply pairs a Result member, serialized ahead of every other member, with one or
' two payload members; ListJob describes a single job and travels inside ArrayOfListJob.
' DataContractSerializer fills these objects through their property setters and keeps unknown
' incoming elements in ExtensionData, so they survive a read-then-write round trip. Each setter
' stores its value only when it differs from the current one, then raises PropertyChanged so bound
' views pick up the new value.
Namespace braraVio.Web.CCAPI

''' <summary>
''' The contract name and namespace, not the class name, decide the element names on the wire, so
''' renaming the class leaves the message format unchanged. Serializable also lets field-based
''' serializers such as BinaryFormatter copy the fields, which is what the OptionalField and
''' NonSerialized marks below act on. DebuggerStepThrough makes the debugger step over these
''' accessors.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="GetAttachmentPreview_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
 System.SerializableAttribute()>  _
Public Class GetAttachmentPreview_Response
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Holds incoming elements this contract does not know and writes them back on the next
    ''' serialization. NonSerialized keeps this buffer out of field-based serialization, which only
    ''' the data contract serializer can interpret.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

    ''' <summary>
    ''' OptionalField lets field-based deserialization of data saved without this field succeed,
    ''' leaving it Nothing instead of failing.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ResultField As Global.braraVio.Web.CCAPI.Result

    ''' <summary>
    ''' One entry per preview item, each a raw byte array; ArrayOfBase64Binary below sets how the
    ''' entries appear in the message.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private PreviewField As Global.braraVio.Web.CCAPI.ArrayOfBase64Binary

    ''' <summary>
    ''' Set and read by the serializer only; it raises no change notification.
    ''' </summary>
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set(ByVal value As System.Runtime.Serialization.ExtensionDataObject)
            Me.extensionDataField = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property Result() As Global.braraVio.Web.CCAPI.Result
        Get
            ' Result has no Order, so it takes the default and is written before every member with
            ' an explicit Order. EmitDefaultValue false leaves the element out entirely when
            ' Result is Nothing.
            Return Me.ResultField
        End Get
        Set(ByVal value As Global.braraVio.Web.CCAPI.Result)
            ' Compares references, not contents: assigning the same instance does nothing, while a
            ' different instance holding identical data still replaces the field and raises the
            ' event.
            If (Object.ReferenceEquals(Me.ResultField, value) <> true) Then
                Me.ResultField = value
                ' Raised after the field is updated, so a handler that reads Result back already
                ' sees the new value.
                Me.RaisePropertyChanged("Result")
            End If
        End Set
    End Property
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false,Order:=1)>  _
    Public Property Preview() As Global.braraVio.Web.CCAPI.ArrayOfBase64Binary
        Get
            ' Order 1 places Preview right after Result; a Nothing list is left out of the
            ' message, while an empty list is still written as an empty element.
            Return Me.PreviewField
        End Get
        Set(ByVal value As Global.braraVio.Web.CCAPI.ArrayOfBase64Binary)
            ' Only replacing the whole list counts as a change; adding or removing items on the
            ' current list raises no PropertyChanged, because List(Of T) has no change events.
            If (Object.ReferenceEquals(Me.PreviewField, value) <> true) Then
                Me.PreviewField = value
                Me.RaisePropertyChanged("Preview")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Shared by all properties of this class. RaiseEvent does nothing when no handler is attached,
    ''' so setters run by the serializer on a fresh object notify nobody.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        ' The sender is always Me, and the name comes as a literal from each setter, so it must
        ' match the property name exactly for bindings to react.
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Each Byte() in the list becomes one base64Binary element holding base64 text; for example,
''' arrays of 3 and 6 bytes produce elements of 4 and 8 characters. The subclass adds no behavior to
''' List(Of Byte()); it exists to carry the contract and item names.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.CollectionDataContractAttribute(Name:="ArrayOfBase64Binary", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", ItemName:="base64Binary"),  _
 System.SerializableAttribute()>  _
Public Class ArrayOfBase64Binary
    Inherits System.Collections.Generic.List(Of Byte())
End Class

''' <summary>
''' Has the same members as CreateSerialJob_Response below; only the contract element name tells the
''' two replies apart.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="CreateCircularJob_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
 System.SerializableAttribute()>  _
Public Class CreateCircularJob_Response
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Each reply object keeps its own buffer, so unknown elements from one reply are never carried
    ''' into another object.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ResultField As Global.braraVio.Web.CCAPI.Result

    ''' <summary>
    ''' Nothing when the reply carries no JobId, since the element is optional on the wire.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private JobIdField As String

    ''' <summary>
    ''' Unlike the reference fields, this field has no OptionalField mark, so field-based
    ''' deserialization of data that lacks it fails. That matches IsRequired on Contingent.
    ''' </summary>
    Private ContingentField As Double

    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set(ByVal value As System.Runtime.Serialization.ExtensionDataObject)
            Me.extensionDataField = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property Result() As Global.braraVio.Web.CCAPI.Result
        Get
            Return Me.ResultField
        End Get
        Set(ByVal value As Global.braraVio.Web.CCAPI.Result)
            ' Same reference comparison as the other replies: only a different Result instance
            ' triggers a notification.
            If (Object.ReferenceEquals(Me.ResultField, value) <> true) Then
                Me.ResultField = value
                Me.RaisePropertyChanged("Result")
            End If
        End Set
    End Property
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false,Order:=1)>  _
    Public Property JobId() As String
        Get
            Return Me.JobIdField
        End Get
        Set(ByVal value As String)
            ' Strings are compared by reference here, so a JobId with the same text but from a
            ' different string instance still raises JobId changed.
            If (Object.ReferenceEquals(Me.JobIdField, value) <> true) Then
                Me.JobIdField = value
                Me.RaisePropertyChanged("JobId")
            End If
        End Set
    End Property
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true,Order:=2)>  _
    Public Property Contingent() As Double
        Get
            ' IsRequired makes deserialization throw when a reply lacks Contingent. On write the
            ' value is always emitted, even when it is 0, because EmitDefaultValue is left at its
            ' default here.
            Return Me.ContingentField
        End Get
        Set(ByVal value As Double)
            ' Double.Equals counts NaN as equal to NaN and 0.0 as equal to -0.0, so neither pair
            ' raises a notification; any other difference, however small, does.
            If (Me.ContingentField.Equals(value) <> true) Then
                Me.ContingentField = value
                Me.RaisePropertyChanged("Contingent")
            End If
        End Set
    End Property

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        ' Handlers receive only the property name; they must read the property again to get the
        ' value.
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Identical in shape to CreateCircularJob_Response; the two differ only in contract name, so a
''' change to one reply's members is not reflected in the other.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="CreateSerialJob_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
 System.SerializableAttribute()>  _
Public Class CreateSerialJob_Response
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ResultField As Global.braraVio.Web.CCAPI.Result

    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private JobIdField As String

    ''' <summary>
    ''' A value-type field is never Nothing; before a reply is read it holds 0.0.
    ''' </summary>
    Private ContingentField As Double

    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set(ByVal value As System.Runtime.Serialization.ExtensionDataObject)
            Me.extensionDataField = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property Result() As Global.braraVio.Web.CCAPI.Result
        Get
            Return Me.ResultField
        End Get
        Set(ByVal value As Global.braraVio.Web.CCAPI.Result)
            ' Result is compared by reference, as in every reply here.
            If (Object.ReferenceEquals(Me.ResultField, value) <> true) Then
                Me.ResultField = value
                Me.RaisePropertyChanged("Result")
            End If
        End Set
    End Property
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false,Order:=1)>  _
    Public Property JobId() As String
        Get
            Return Me.JobIdField
        End Get
        Set(ByVal value As String)
            ' Replacing JobId with Nothing after it held text counts as a change and raises the
            ' event.
            If (Object.ReferenceEquals(Me.JobIdField, value) <> true) Then
                Me.JobIdField = value
                Me.RaisePropertyChanged("JobId")
            End If
        End Set
    End Property
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true,Order:=2)>  _
    Public Property Contingent() As Double
        Get
            Return Me.ContingentField
        End Get
        Set(ByVal value As Double)
            ' Value comparison rather than a reference check, because Double is a value type;
            ' setting Contingent from 2.5 to 2.5 raises nothing.
            If (Me.ContingentField.Equals(value) <> true) Then
                Me.ContingentField = value
                Me.RaisePropertyChanged("Contingent")
            End If
        End Set
    End Property

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Carries one attachment as a single byte-array element, unlike the preview reply, which wraps
''' several arrays in ArrayOfBase64Binary.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="GetAttachment_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
 System.SerializableAttribute()>  _
Public Class GetAttachment_Response
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ResultField As Global.braraVio.Web.CCAPI.Result

    ''' <summary>
    ''' A plain byte array serialized as one base64 element and omitted when Nothing.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private AttachmentField() As Byte

    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set(ByVal value As System.Runtime.Serialization.ExtensionDataObject)
            Me.extensionDataField = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property Result() As Global.braraVio.Web.CCAPI.Result
        Get
            Return Me.ResultField
        End Get
        Set(ByVal value As Global.braraVio.Web.CCAPI.Result)
            If (Object.ReferenceEquals(Me.ResultField, value) <> true) Then
                Me.ResultField = value
                Me.RaisePropertyChanged("Result")
            End If
        End Set
    End Property
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false,Order:=1)>  _
    Public Property Attachment() As Byte()
        Get
            ' Returns the stored array itself, so callers that write into it change this object's
            ' content directly.
            Return Me.AttachmentField
        End Get
        Set(ByVal value As Byte())
            ' Writing into the existing array, for example Attachment(0) = 1, changes the content
            ' without raising PropertyChanged; only a new array instance counts as a change.
            If (Object.ReferenceEquals(Me.AttachmentField, value) <> true) Then
                Me.AttachmentField = value
                Me.RaisePropertyChanged("Attachment")
            End If
        End Set
    End Property

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Lists the attachment methods the service reports, as an array of AttachmentMethod behind the
''' usual Result.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="GetAvailableAttachmentMethods_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
 System.SerializableAttribute()>  _
Public Class GetAvailableAttachmentMethods_Response
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ResultField As Global.braraVio.Web.CCAPI.Result

    ''' <summary>
    ''' A plain array rather than a named collection type, so the serializer derives the wrapper and
    ''' item element names from AttachmentMethod instead of from a CollectionDataContract here.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private MethodsField() As Global.braraVio.Web.CCAPI.AttachmentMethod

    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set(ByVal value As System.Runtime.Serialization.ExtensionDataObject)
            Me.extensionDataField = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property Result() As Global.braraVio.Web.CCAPI.Result
        Get
            Return Me.ResultField
        End Get
        Set(ByVal value As Global.braraVio.Web.CCAPI.Result)
            If (Object.ReferenceEquals(Me.ResultField, value) <> true) Then
                Me.ResultField = value
                Me.RaisePropertyChanged("Result")
            End If
        End Set
    End Property
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false,Order:=1)>  _
    Public Property Methods() As Global.braraVio.Web.CCAPI.AttachmentMethod()
        Get
            Return Me.MethodsField
        End Get
        Set(ByVal value As Global.braraVio.Web.CCAPI.AttachmentMethod())
            ' Arrays have a fixed size, so adding a method means building a new array and
            ' assigning it, which raises the event.
            If (Object.ReferenceEquals(Me.MethodsField, value) <> true) Then
                Me.MethodsField = value
                Me.RaisePropertyChanged("Methods")
            End If
        End Set
    End Property

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Returns full job descriptions as ListJob entries, whereas GetJobs_Response below returns only
''' job ids.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="GetJobsList_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
 System.SerializableAttribute()>  _
Public Class GetJobsList_Response
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ResultField As Global.braraVio.Web.CCAPI.Result

    ''' <summary>
    ''' The element is omitted when Nothing; a reply with no jobs can therefore arrive as either
    ''' Nothing or an empty list, and callers reading Jobs must handle both cases.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private JobsField As Global.braraVio.Web.CCAPI.ArrayOfListJob

    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set(ByVal value As System.Runtime.Serialization.ExtensionDataObject)
            Me.extensionDataField = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property Result() As Global.braraVio.Web.CCAPI.Result
        Get
            Return Me.ResultField
        End Get
        Set(ByVal value As Global.braraVio.Web.CCAPI.Result)
            If (Object.ReferenceEquals(Me.ResultField, value) <> true) Then
                Me.ResultField = value
                Me.RaisePropertyChanged("Result")
            End If
        End Set
    End Property
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false,Order:=1)>  _
    Public Property Jobs() As Global.braraVio.Web.CCAPI.ArrayOfListJob
        Get
            Return Me.JobsField
        End Get
        Set(ByVal value As Global.braraVio.Web.CCAPI.ArrayOfListJob)
            ' Replacing the list raises Jobs changed; editing a ListJob inside it raises that
            ' job's own PropertyChanged, not this one.
            If (Object.ReferenceEquals(Me.JobsField, value) <> true) Then
                Me.JobsField = value
                Me.RaisePropertyChanged("Jobs")
            End If
        End Set
    End Property

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Each ListJob is written inside a Job element: three jobs yield three Job children under Jobs,
''' and an empty list yields an empty wrapper.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.CollectionDataContractAttribute(Name:="ArrayOfListJob", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", ItemName:="Job"),  _
 System.SerializableAttribute()>  _
Public Class ArrayOfListJob
    Inherits System.Collections.Generic.List(Of Global.braraVio.Web.CCAPI.ListJob)
End Class

''' <summary>
''' Describes one job within a listing. It has no Result member of its own and is used in this file
''' only as an item of ArrayOfListJob.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="ListJob", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
 System.SerializableAttribute()>  _
Public Class ListJob
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

    ''' <summary>
    ''' Id and ReferenceId are optional strings and stay Nothing when absent from the message.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private IdField As String

    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ReferenceIdField As String

    ''' <summary>
    ''' The value-type fields below all have matching IsRequired members, so every listed job must
    ''' carry a creation time, charges, letter count and both flags.
    ''' </summary>
    Private CreatedAtField As Date

    Private ChargeField As Double

    Private ChargeVATField As Double

    ''' <summary>
    ''' Holds 0 until set; because the member is required, a 0 read from a message was actually sent
    ''' by the service.
    ''' </summary>
    Private NumberOfLettersField As Integer

    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private DescriptionField As String

    Private ApprovedField As Boolean

    Private CancelledField As Boolean

    ''' <summary>
    ''' The object-valued members below are optional and stay Nothing when the service leaves them
    ''' out.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private StatusField As Global.braraVio.Web.CCAPI.JobStatus

    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private JobTypeField As Global.braraVio.Web.CCAPI.JobType

    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private OptionsField As Global.braraVio.Web.CCAPI.Options

    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private SettingsField As Global.braraVio.Web.CCAPI.PrintSettings

    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set(ByVal value As System.Runtime.Serialization.ExtensionDataObject)
            Me.extensionDataField = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property Id() As String
        Get
            ' Id and ReferenceId both lack an Order, so the serializer writes them first, sorted
            ' by name: Id, then ReferenceId.
            Return Me.IdField
        End Get
        Set(ByVal value As String)
            If (Object.ReferenceEquals(Me.IdField, value) <> true) Then
                Me.IdField = value
                Me.RaisePropertyChanged("Id")
            End If
        End Set
    End Property
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property ReferenceId() As String
        Get
            Return Me.ReferenceIdField
        End Get
        Set(ByVal value As String)
            ' A reference comparison, as for Id; two separately read strings with equal text count
            ' as different.
            If (Object.ReferenceEquals(Me.ReferenceIdField, value) <> true) Then
                Me.ReferenceIdField = value
                Me.RaisePropertyChanged("ReferenceId")
            End If
        End Set
    End Property
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true,Order:=2)>  _
    Public Property CreatedAt() As Date
        Get
            ' Order 2 follows the unordered members; no member uses Order 1, which is allowed,
            ' since Order values are only sorted.
            Return Me.CreatedAtField
        End Get
        Set(ByVal value As Date)
            ' Date.Equals compares ticks only, so changing just the Kind (Utc versus Local with
            ' the same ticks) raises no notification.
            If (Me.CreatedAtField.Equals(value) <> true) Then
                Me.CreatedAtField = value
                Me.RaisePropertyChanged("CreatedAt")
            End If
        End Set
    End Property
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true,Order:=3)>  _
    Public Property Charge() As Double
        Get
            ' Charge and ChargeVAT are separate values; nothing here checks or computes one from
            ' the other.
            Return Me.ChargeField
        End Get
        Set(ByVal value As Double)
            If (Me.ChargeField.Equals(value) <> true) Then
                Me.ChargeField = value
                Me.RaisePropertyChanged("Charge")
            End If
        End Set
    End Property
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true,Order:=4)>  _
    Public Property ChargeVAT() As Double
        Get
            Return Me.ChargeVATField
        End Get
        Set(ByVal value As Double)
            ' Uses the same Double.Equals comparison as Charge, so NaN replacing NaN is not
            ' reported.
            If (Me.ChargeVATField.Equals(value) <> true) Then
                Me.ChargeVATField = value
                Me.RaisePropertyChanged("ChargeVAT")
            End If
        End Set
    End Property
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true,Order:=5)>  _
    Public Property NumberOfLetters() As Integer
        Get
            Return Me.NumberOfLettersField
        End Get
        Set(ByVal value As Integer)
            ' Integer comparison by value; setting 5 when the count is already 5 raises nothing.
            If (Me.NumberOfLettersField.Equals(value) <> true) Then
                Me.NumberOfLettersField = value
                Me.RaisePropertyChanged("NumberOfLetters")
            End If
        End Set
    End Property
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false,Order:=6)>  _
    Public Property Description() As String
        Get
            ' Order 6 places Description after the numeric members; it is omitted when Nothing.
            Return Me.DescriptionField
        End Get
        Set(ByVal value As String)
            If (Object.ReferenceEquals(Me.DescriptionField, value) <> true) Then
                Me.DescriptionField = value
                Me.RaisePropertyChanged("Description")
            End If
        End Set
    End Property
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true,Order:=7)>  _
    Public Property Approved() As Boolean
        Get
            ' Required, so False is still written out rather than dropped as a default value.
            Return Me.ApprovedField
        End Get
        Set(ByVal value As Boolean)
            If (Me.ApprovedField.Equals(value) <> true) Then
                Me.ApprovedField = value
                Me.RaisePropertyChanged("Approved")
            End If
        End Set
    End Property
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true,Order:=8)>  _
    Public Property Cancelled() As Boolean
        Get
            Return Me.CancelledField
        End Get
        Set(ByVal value As Boolean)
            ' Approved and Cancelled are independent flags; the class does not stop both from
            ' being True.
            If (Me.CancelledField.Equals(value) <> true) Then
                Me.CancelledField = value
                Me.RaisePropertyChanged("Cancelled")
            End If
        End Set
    End Property
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false,Order:=9)>  _
    Public Property Status() As Global.braraVio.Web.CCAPI.JobStatus
        Get
            Return Me.StatusField
        End Get
        Set(ByVal value As Global.braraVio.Web.CCAPI.JobStatus)
            ' Status is compared by reference, so assigning a new object with the same content
            ' still counts as a change.
            If (Object.ReferenceEquals(Me.StatusField, value) <> true) Then
                Me.StatusField = value
                Me.RaisePropertyChanged("Status")
            End If
        End Set
    End Property
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false,Order:=10)>  _
    Public Property JobType() As Global.braraVio.Web.CCAPI.JobType
        Get
            Return Me.JobTypeField
        End Get
        Set(ByVal value As Global.braraVio.Web.CCAPI.JobType)
            If (Object.ReferenceEquals(Me.JobTypeField, value) <> true) Then
                Me.JobTypeField = value
                Me.RaisePropertyChanged("JobType")
            End If
        End Set
    End Property
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false,Order:=11)>  _
    Public Property Options() As Global.braraVio.Web.CCAPI.Options
        Get
            ' Options and Settings are held by reference; changes made inside those objects do not
            ' raise this job's PropertyChanged.
            Return Me.OptionsField
        End Get
        Set(ByVal value As Global.braraVio.Web.CCAPI.Options)
            If (Object.ReferenceEquals(Me.OptionsField, value) <> true) Then
                Me.OptionsField = value
                Me.RaisePropertyChanged("Options")
            End If
        End Set
    End Property
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false,Order:=12)>  _
    Public Property Settings() As Global.braraVio.Web.CCAPI.PrintSettings
        Get
            Return Me.SettingsField
        End Get
        Set(ByVal value As Global.braraVio.Web.CCAPI.PrintSettings)
            ' Order 12 makes Settings the last known member written for a job.
            If (Object.ReferenceEquals(Me.SettingsField, value) <> true) Then
                Me.SettingsField = value
                Me.RaisePropertyChanged("Settings")
            End If
        End Set
    End Property

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        ' Each ListJob raises its own events; a collection holding it is not notified when one of
        ' its members changes.
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Returns only job identifiers, in an ArrayOfString3, alongside the shared Result.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="GetJobs_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
 System.SerializableAttribute()>  _
Public Class GetJobs_Response
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private ResultField As Global.braraVio.Web.CCAPI.Result

    ''' <summary>
    ''' The element is left out when Nothing, in which case no JobIds element appears in the message
    ''' at all.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private JobIdsField As Global.braraVio.Web.CCAPI.ArrayOfString3

    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set(ByVal value As System.Runtime.Serialization.ExtensionDataObject)
            Me.extensionDataField = value
        End Set
    End Property

    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
    Public Property Result() As Global.braraVio.Web.CCAPI.Result
        Get
            Return Me.ResultField
        End Get
        Set(ByVal value As Global.braraVio.Web.CCAPI.Result)
            If (Object.ReferenceEquals(Me.ResultField, value) <> true) Then
                Me.ResultField = value
                Me.RaisePropertyChanged("Result")
            End If
        End Set
    End Property
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false,Order:=1)>  _
    Public Property JobIds() As Global.braraVio.Web.CCAPI.ArrayOfString3
        Get
            Return Me.JobIdsField
        End Get
        Set(ByVal value As Global.braraVio.Web.CCAPI.ArrayOfString3)
            ' Replacing the id list raises JobIds changed; adding ids to the current list does
            ' not.
            If (Object.ReferenceEquals(Me.JobIdsField, value) <> true) Then
                Me.JobIdsField = value
                Me.RaisePropertyChanged("JobIds")
            End If
        End Set
    End Property

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Each string becomes one JobId element; a Nothing entry is written as a nil JobId element rather
''' than skipped, so the item count is preserved.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.CollectionDataContractAttribute(Name:="ArrayOfString3", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", ItemName:="JobId"),  _
 System.SerializableAttribute()>  _
Public Class ArrayOfString3
    Inherits System.Collections.Generic.List(Of String)
End Class

End Namespace
