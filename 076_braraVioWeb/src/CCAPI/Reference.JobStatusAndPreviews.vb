' Holds the reply shapes for a remote service: job status, job-id lookup by client transaction id,
' two preview-image calls and a recipient fetch, plus the nested JobType, JobStatus and Recipient
' types they carry. The DataContractSerializer fills each object by matching element names, the
' contract namespace and the Order values below. Elements it cannot map go into ExtensionData, and
' they are written back out when the object is serialized again. Every data member setter stores a
' value only when it differs from the current one and then raises PropertyChanged, so observers
' see each real change once. Each *_Response class pairs a Result member with its own payload
' members.
Option Strict On
Option Explicit On


Namespace braraVio.Web.CCAPI
    
    ''' <summary>
    ''' The Name and Namespace in DataContract must match the incoming XML exactly; on a mismatch no
    ''' member is matched, and the IsRequired dates and numbers make ReadObject throw. Serializable
    ''' also lets field-based formatters such as BinaryFormatter persist the private fields
    ''' directly. DebuggerStepThrough makes the debugger step over these accessors.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GetJobstatus_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class GetJobstatus_Response
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' NonSerialized keeps the extension bag out of field-based formatting, so it only lives
        ''' through the data contract path. There the serializer fills it with unmapped elements and
        ''' replays them on output, which stops a round trip from dropping data this class does not
        ''' model.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Under field-based formatters, OptionalField lets a stream that lacks this field still
        ''' load, leaving it Nothing. Only the reference-typed fields carry it here; the Date,
        ''' Double and Boolean fields pair with IsRequired members instead.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ResultField As Result
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private JobTypeField As JobType
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ReferenceIdField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private StatusField As JobStatus
        
        ''' <summary>
        ''' A Date field that is never set holds the default Date value. Because CreatedAt does not
        ''' set EmitDefaultValue to false, serializing a fresh object writes that default rather
        ''' than omitting the element.
        ''' </summary>
        Private CreatedAtField As Date
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ClientTransactionIdField As String
        
        Private ModifiedAtField As Date
        
        ''' <summary>
        ''' Price is IsRequired, so a reply with no Price element fails to deserialize instead of
        ''' silently reading the field's default of 0.0.
        ''' </summary>
        Private PriceField As Double
        
        Private TimeToDeliverField As Date
        
        Private TestModeField As Boolean
        
        ''' <summary>
        ''' Browsable(false) hides the bag from property grids. Unlike the data members, its setter
        ''' raises no PropertyChanged, so swapping the bag notifies no one.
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
        ''' Result has no Order, so it takes the default order and is placed before every member
        ''' that has an explicit Order. EmitDefaultValue false drops the element entirely when
        ''' Result is Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Result() As Result
            Get
                Return Me.ResultField
            End Get
            Set
                ' The identity check means that reassigning the same instance, or Nothing over
                ' Nothing, raises nothing. A different instance raises the event even if its
                ' contents match.
                If (Object.ReferenceEquals(Me.ResultField, value) <> true) Then
                    Me.ResultField = value
                    Me.RaisePropertyChanged("Result")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Orders 1 to 9 fix the element sequence after Result: JobType, ReferenceId, Status,
        ''' CreatedAt, ClientTransactionId, ModifiedAt, Price, TimeToDeliver, TestMode. When
        ''' reading, an element that arrives out of this sequence is not bound to its property. It
        ''' ends up in ExtensionData, or causes an exception if the member is IsRequired.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property JobType() As JobType
            Get
                Return Me.JobTypeField
            End Get
            Set
                If (Object.ReferenceEquals(Me.JobTypeField, value) <> true) Then
                    Me.JobTypeField = value
                    Me.RaisePropertyChanged("JobType")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property ReferenceId() As String
            Get
                Return Me.ReferenceIdField
            End Get
            Set
                ' For strings, ReferenceEquals compares identity, not text. Setting "A" and then a
                ' separately built string "A" raises ReferenceId twice, although interned literals
                ' share one instance and raise only once.
                If (Object.ReferenceEquals(Me.ReferenceIdField, value) <> true) Then
                    Me.ReferenceIdField = value
                    Me.RaisePropertyChanged("ReferenceId")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Property Status() As JobStatus
            Get
                Return Me.StatusField
            End Get
            Set
                ' Status holds a nested JobStatus object. Changes made inside it raise that
                ' object's own PropertyChanged, not this one; only replacing the whole instance
                ' raises Status here.
                If (Object.ReferenceEquals(Me.StatusField, value) <> true) Then
                    Me.StatusField = value
                    Me.RaisePropertyChanged("Status")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' IsRequired makes ReadObject throw SerializationException when CreatedAt is absent. With
        ''' EmitDefaultValue left true, the element is always written, even when it holds the
        ''' default Date.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=4)>  _
        Public Property CreatedAt() As Date
            Get
                Return Me.CreatedAtField
            End Get
            Set
                ' Date.Equals compares ticks only. Assigning the same instant with a different
                ' Kind, Utc instead of Local, counts as unchanged, so the stored value keeps its
                ' old Kind and no event fires.
                If (Me.CreatedAtField.Equals(value) <> true) Then
                    Me.CreatedAtField = value
                    Me.RaisePropertyChanged("CreatedAt")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public Property ClientTransactionId() As String
            Get
                Return Me.ClientTransactionIdField
            End Get
            Set
                ' EmitDefaultValue false means a Nothing ClientTransactionId is left out of the
                ' output rather than sent as an empty or nil element.
                If (Object.ReferenceEquals(Me.ClientTransactionIdField, value) <> true) Then
                    Me.ClientTransactionIdField = value
                    Me.RaisePropertyChanged("ClientTransactionId")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=6)>  _
        Public Property ModifiedAt() As Date
            Get
                Return Me.ModifiedAtField
            End Get
            Set
                ' ModifiedAt follows the same rule as CreatedAt: a required element, compared by
                ' ticks, with a notification only when the ticks differ.
                If (Me.ModifiedAtField.Equals(value) <> true) Then
                    Me.ModifiedAtField = value
                    Me.RaisePropertyChanged("ModifiedAt")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=7)>  _
        Public Property Price() As Double
            Get
                Return Me.PriceField
            End Get
            Set
                ' Double.Equals treats NaN as equal to NaN, unlike the = operator, so assigning
                ' NaN twice raises only once. 0.0 and -0.0 also compare equal, so moving between
                ' them stores nothing and raises nothing.
                If (Me.PriceField.Equals(value) <> true) Then
                    Me.PriceField = value
                    Me.RaisePropertyChanged("Price")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=8)>  _
        Public Property TimeToDeliver() As Date
            Get
                Return Me.TimeToDeliverField
            End Get
            Set
                ' TimeToDeliver is a required Date, so a reply missing it is rejected by
                ' ReadObject, and a value is always emitted.
                If (Me.TimeToDeliverField.Equals(value) <> true) Then
                    Me.TimeToDeliverField = value
                    Me.RaisePropertyChanged("TimeToDeliver")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=9)>  _
        Public Property TestMode() As Boolean
            Get
                Return Me.TestModeField
            End Get
            Set
                ' For a Boolean the event fires only on a real flip. False then True raises once;
                ' True then True raises nothing.
                If (Me.TestModeField.Equals(value) <> true) Then
                    Me.TestModeField = value
                    Me.RaisePropertyChanged("TestMode")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Handlers run synchronously inside the setter, after the field is already updated. A
        ''' handler that reads the property therefore sees the new value, and an exception in a
        ''' handler propagates out of the assignment.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' RaiseEvent does nothing when no handler is attached, so no null check is needed. The
        ''' name passed in is a literal, so renaming a property requires updating its string, or
        ''' listeners keyed on the name stop matching.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' JobType has two members and neither sets Order. The serializer therefore orders them
    ''' alphabetically, Code then Description, and expects that sequence when reading.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="JobType", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class JobType
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' CodeField is an Integer with no OptionalField, matching its IsRequired member; unset, it
        ''' holds 0, and 0 is written.
        ''' </summary>
        Private CodeField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DescriptionField As String
        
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
        ''' Code is required, so a JobType element without Code makes deserialization of the whole
        ''' enclosing reply fail, not just this object.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property Code() As Integer
            Get
                Return Me.CodeField
            End Get
            Set
                If (Me.CodeField.Equals(value) <> true) Then
                    Me.CodeField = value
                    Me.RaisePropertyChanged("Code")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Description() As String
            Get
                Return Me.DescriptionField
            End Get
            Set
                ' Description uses the identity test like the other strings. Clearing it to
                ' Nothing raises once, and the element is then omitted on output.
                If (Object.ReferenceEquals(Me.DescriptionField, value) <> true) Then
                    Me.DescriptionField = value
                    Me.RaisePropertyChanged("Description")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' JobStatus serializes StatusCode and StatusNumber first, in alphabetical order because they
    ''' lack Order, then StatusMessage with Order 2. The unused order value 1 has no effect, since
    ''' only the relative order matters.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="JobStatus", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class JobStatus
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' The field's type JobStatusEnum is used as it stands. Its required member means the
        ''' element must be present when reading.
        ''' </summary>
        Private StatusCodeField As JobStatusEnum
        
        Private StatusNumberField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private StatusMessageField As String
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property StatusCode() As JobStatusEnum
            Get
                Return Me.StatusCodeField
            End Get
            Set
                ' This setter compares with Equals rather than by reference, so whether an
                ' assignment counts as a change depends on JobStatusEnum's own equality.
                If (Me.StatusCodeField.Equals(value) <> true) Then
                    Me.StatusCodeField = value
                    Me.RaisePropertyChanged("StatusCode")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property StatusNumber() As Integer
            Get
                Return Me.StatusNumberField
            End Get
            Set
                ' Integers compare by value: 3 then 3 raises nothing, 3 then 4 raises StatusNumber
                ' once.
                If (Me.StatusNumberField.Equals(value) <> true) Then
                    Me.StatusNumberField = value
                    Me.RaisePropertyChanged("StatusNumber")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property StatusMessage() As String
            Get
                Return Me.StatusMessageField
            End Get
            Set
                ' StatusMessage is optional and omitted when Nothing, so a status reply can carry
                ' the two required numbers without any text.
                If (Object.ReferenceEquals(Me.StatusMessageField, value) <> true) Then
                    Me.StatusMessageField = value
                    Me.RaisePropertyChanged("StatusMessage")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' The contract name is split over two literals joined with &amp;; being constants, they form
    ''' one name at compile time. Any extra character at the break would change the name and stop
    ''' the element from matching.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GetJobIdFromClientTransactionId_Resp"& _ 
        "onse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class GetJobIdFromClientTransactionId_Response
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ResultField As Result
        
        ''' <summary>
        ''' JobIdField has OptionalField, so a field-based stream without it loads with Nothing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private JobIdField As String
        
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
        ''' As in the other replies, Result carries no Order and is written first, before JobId.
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
        ''' JobId has Order 1, so it follows Result. When it is Nothing, only Result is emitted.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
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
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' This reply carries Result and two byte arrays. The DataContractSerializer writes each Byte()
    ''' as base64 text inside its element, and decodes it back into a new array when reading.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="PreviewDocumentFirstPage_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class PreviewDocumentFirstPage_Response
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ResultField As Result
        
        ''' <summary>
        ''' Array fields hold whatever instance was assigned; the class does not copy it.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PreviewImageField() As Byte
        
        ''' <summary>
        ''' Nothing in this class ties PreviewImageCompressed to PreviewImage. Either, both or
        ''' neither may be Nothing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PreviewImageCompressedField() As Byte
        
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
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property PreviewImage() As Byte()
            Get
                ' The getter hands out the stored array itself, so a caller that edits its bytes
                ' changes this object's content.
                Return Me.PreviewImageField
            End Get
            Set
                ' The identity test on arrays means that editing bytes in place raises no event.
                ' Only assigning a different array instance, or Nothing, raises PreviewImage.
                If (Object.ReferenceEquals(Me.PreviewImageField, value) <> true) Then
                    Me.PreviewImageField = value
                    Me.RaisePropertyChanged("PreviewImage")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property PreviewImageCompressed() As Byte()
            Get
                Return Me.PreviewImageCompressedField
            End Get
            Set
                ' A Nothing value here is dropped from the output because of EmitDefaultValue
                ' false, so a reply may omit the compressed image entirely.
                If (Object.ReferenceEquals(Me.PreviewImageCompressedField, value) <> true) Then
                    Me.PreviewImageCompressedField = value
                    Me.RaisePropertyChanged("PreviewImageCompressed")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' This class has the same member shape as PreviewDocumentFirstPage_Response but a different
    ''' contract name. The serializer will not read one's XML into the other, because the root
    ''' element name must match.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="PreviewDocumentRecipient_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class PreviewDocumentRecipient_Response
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ResultField As Result
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PreviewImageField() As Byte
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PreviewImageCompressedField() As Byte
        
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
                ' Result again has no Order and precedes both image members in the output.
                If (Object.ReferenceEquals(Me.ResultField, value) <> true) Then
                    Me.ResultField = value
                    Me.RaisePropertyChanged("Result")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property PreviewImage() As Byte()
            Get
                Return Me.PreviewImageField
            End Get
            Set
                ' As in the first-page reply, only a new array reference, not changed bytes,
                ' triggers the notification.
                If (Object.ReferenceEquals(Me.PreviewImageField, value) <> true) Then
                    Me.PreviewImageField = value
                    Me.RaisePropertyChanged("PreviewImage")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property PreviewImageCompressed() As Byte()
            Get
                Return Me.PreviewImageCompressedField
            End Get
            Set
                ' The compressed image member is independent of PreviewImage and is omitted on
                ' output when Nothing.
                If (Object.ReferenceEquals(Me.PreviewImageCompressedField, value) <> true) Then
                    Me.PreviewImageCompressedField = value
                    Me.RaisePropertyChanged("PreviewImageCompressed")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' This reply nests a full Recipient object under Result. The Recipient is read as its own
    ''' contract, using its own name and namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GetDocumentRecipient_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class GetDocumentRecipient_Response
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ResultField As Result
        
        ''' <summary>
        ''' RecipientField starts as Nothing and stays Nothing if the reply has no Recipient
        ''' element, so callers must check it before reading its fields.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private RecipientField As Recipient
        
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
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property Recipient() As Recipient
            Get
                Return Me.RecipientField
            End Get
            Set
                ' Replacing the Recipient raises here. Edits to the Recipient's own fields raise
                ' only on that object, so a listener on this reply will not see them.
                If (Object.ReferenceEquals(Me.RecipientField, value) <> true) Then
                    Me.RecipientField = value
                    Me.RaisePropertyChanged("Recipient")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Recipient has twelve string members. All are optional and none is IsRequired, so an empty
    ''' Recipient element still deserializes, with every field left Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    <System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Recipient", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class Recipient
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Every Recipient field carries OptionalField, so a field-based stream missing any of them
        ''' still loads, with that field left Nothing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private SalutationField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TitleField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CompanyField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private FirstNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private AddressField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ZipField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CityField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CountryField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EmailField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TelephoneField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private MobilField As String
        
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
        ''' Salutation and Title have no Order, so they are serialized first, in alphabetical order:
        ''' Salutation, then Title.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Salutation() As String
            Get
                Return Me.SalutationField
            End Get
            Set
                If (Object.ReferenceEquals(Me.SalutationField, value) <> true) Then
                    Me.SalutationField = value
                    Me.RaisePropertyChanged("Salutation")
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
        
        ''' <summary>
        ''' Company through Mobil use Orders 2 to 11 and follow Salutation and Title in that
        ''' sequence. A reordered element on input is not bound to its property and falls into
        ''' ExtensionData.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property Company() As String
            Get
                Return Me.CompanyField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CompanyField, value) <> true) Then
                    Me.CompanyField = value
                    Me.RaisePropertyChanged("Company")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Property Name() As String
            Get
                Return Me.NameField
            End Get
            Set
                ' Name uses the same identity comparison as the other strings, so assigning equal
                ' text from another instance still notifies.
                If (Object.ReferenceEquals(Me.NameField, value) <> true) Then
                    Me.NameField = value
                    Me.RaisePropertyChanged("Name")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Property FirstName() As String
            Get
                Return Me.FirstNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.FirstNameField, value) <> true) Then
                    Me.FirstNameField = value
                    Me.RaisePropertyChanged("FirstName")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public Property Address() As String
            Get
                Return Me.AddressField
            End Get
            Set
                If (Object.ReferenceEquals(Me.AddressField, value) <> true) Then
                    Me.AddressField = value
                    Me.RaisePropertyChanged("Address")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public Property Zip() As String
            Get
                Return Me.ZipField
            End Get
            Set
                ' Zip is kept as a String, so leading zeros or letters in the value are preserved
                ' exactly as received.
                If (Object.ReferenceEquals(Me.ZipField, value) <> true) Then
                    Me.ZipField = value
                    Me.RaisePropertyChanged("Zip")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public Property City() As String
            Get
                Return Me.CityField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CityField, value) <> true) Then
                    Me.CityField = value
                    Me.RaisePropertyChanged("City")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=8)>  _
        Public Property Country() As String
            Get
                Return Me.CountryField
            End Get
            Set
                ' An omitted Country element leaves the field Nothing rather than an empty string,
                ' so callers must treat both as absent.
                If (Object.ReferenceEquals(Me.CountryField, value) <> true) Then
                    Me.CountryField = value
                    Me.RaisePropertyChanged("Country")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=9)>  _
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
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=10)>  _
        Public Property Telephone() As String
            Get
                Return Me.TelephoneField
            End Get
            Set
                If (Object.ReferenceEquals(Me.TelephoneField, value) <> true) Then
                    Me.TelephoneField = value
                    Me.RaisePropertyChanged("Telephone")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=11)>  _
        Public Property Mobil() As String
            Get
                Return Me.MobilField
            End Get
            Set
                ' Mobil is the last member, with Order 11. Appending a new member needs a higher
                ' Order, or it would be sorted into the existing sequence.
                If (Object.ReferenceEquals(Me.MobilField, value) <> true) Then
                    Me.MobilField = value
                    Me.RaisePropertyChanged("Mobil")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Each class declares its own event, so a listener must attach separately to every nested
        ''' object it wants to observe.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' RaisePropertyChanged is Protected, so a derived class can signal a change for its own
        ''' members with this same event.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
End Namespace
