' Defines the data-contract classes that describe one document job and the replies to creating
' such a job. File holds the document content and its print, sign and delivery options, and it can
' own a Signature, a NotePaper and an ArrayOfJobAttachment list of JobAttachment items.
' CreateJob_Response and CreateAdvertisingJob_Response carry the job id and figures returned for a
' job. Every class pairs private backing fields with properties whose setters store the new value
' and raise PropertyChanged only when the value differs. DataMember Order fixes the XML element
' sequence, IsRequired members must be present when reading, and EmitDefaultValue:=False members
' are left out while they are Nothing. ExtensionData keeps unknown elements so they survive a
' read-modify-write round trip.
Namespace braraVio.Web.CCAPI
    
    ''' <summary>
    ''' All classes here share one XML namespace, and the DataContractSerializer needs it to match
    ''' element names. Inside this namespace an unqualified File resolves to this class rather than
    ''' System.IO.File. DebuggerStepThrough makes the debugger step over these property bodies.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="File", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class File
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' NonSerialized keeps this bag out of the binary-formatter path that SerializableAttribute
        ''' enables. Through IExtensibleDataObject, the DataContractSerializer fills it with
        ''' incoming elements that no DataMember matches, and it writes them back when this object
        ''' is serialized again.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' SignMethod, SignDocumentType, DeliverBy, ConvertTo, Enveloping and PaymentForm are plain
        ''' Integer codes. Nothing in this class restricts their range, so any value, including the
        ''' default 0, is sent as is.
        ''' </summary>
        Private SignMethodField As Integer
        
        Private SignDocumentTypeField As Integer
        
        Private DeliverByField As Integer
        
        ''' <summary>
        ''' OptionalField lets a binary-formatted stream that lacks this field still deserialize,
        ''' leaving the field Nothing. Fields without the attribute, such as the integers and
        ''' booleans, are expected in such a stream.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private FilenameField As String
        
        ''' <summary>
        ''' Holds a byte array by reference. The class never copies, compresses or checks its
        ''' contents.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private BytesField As Byte()
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CompressedBytesField As Byte()
        
        Private ConvertToField As Integer
        
        Private ColorField As Boolean
        
        Private DuplexField As Boolean
        
        Private EnvelopingField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private SignatureField As Signature
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NotePaperField As NotePaper
        
        Private BorderlessField As Boolean
        
        Private HeavyPaperField As Boolean
        
        Private PaymentFormField As Integer
        
        ''' <summary>
        ''' Holds the whole attachment list by reference, so items the caller adds to that list
        ''' later are part of what gets serialized.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private AttachmentsField As ArrayOfJobAttachment
        
        ''' <summary>
        ''' Browsable(False) hides the extension bag from property grids and designers, because it
        ''' is serializer plumbing rather than job data.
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
        ''' IsRequired with no Order leaves Order at its default of -1, so SignMethod is written
        ''' before every numbered member. Reading XML that lacks this element throws a
        ''' SerializationException instead of leaving the field at 0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(isrequired:=true)>  _
        Public Property SignMethod() As Integer
            Get
                Return Me.SignMethodField
            End Get
            Set(ByVal value As Integer)
                ' The Equals check suppresses the event when the same number is assigned again.
                ' For example, setting 2 while the field already holds 2 changes nothing and
                ' notifies no one.
                If (Me.SignMethodField.Equals(value) <> true) Then
                    Me.SignMethodField = value
                    Me.RaisePropertyChanged("SignMethod")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(isrequired:=true, Order:=1)>  _
        Public Property SignDocumentType() As Integer
            Get
                Return Me.SignDocumentTypeField
            End Get
            Set(ByVal value As Integer)
                If (Me.SignDocumentTypeField.Equals(value) <> true) Then
                    Me.SignDocumentTypeField = value
                    Me.RaisePropertyChanged("SignDocumentType")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Orders 1 and 2 place SignDocumentType and DeliverBy directly after SignMethod, so these
        ''' three required codes always lead the File element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(isrequired:=true, Order:=2)>  _
        Public Property DeliverBy() As Integer
            Get
                Return Me.DeliverByField
            End Get
            Set(ByVal value As Integer)
                If (Me.DeliverByField.Equals(value) <> true) Then
                    Me.DeliverByField = value
                    Me.RaisePropertyChanged("DeliverBy")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' EmitDefaultValue:=False means a Nothing filename produces no element at all rather than
        ''' a nil element. An empty string is not the default, so it is still written.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Property Filename() As String
            Get
                Return Me.FilenameField
            End Get
            Set(ByVal value As String)
                ' Strings are compared by reference, not by text. Assigning an equal but
                ' separately built string, such as one returned by String.Concat, replaces the
                ' field and raises the event even though the text is unchanged.
                If (Object.ReferenceEquals(Me.FilenameField, value) <> true) Then
                    Me.FilenameField = value
                    Me.RaisePropertyChanged("Filename")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' The setter keeps the caller's array itself. Writing into that array afterwards changes
        ''' what will be serialized without raising PropertyChanged, because only a replaced
        ''' reference is detected.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Property Bytes() As Byte()
            Get
                Return Me.BytesField
            End Get
            Set(ByVal value As Byte())
                If (Object.ReferenceEquals(Me.BytesField, value) <> true) Then
                    Me.BytesField = value
                    Me.RaisePropertyChanged("Bytes")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Bytes and CompressedBytes are independent optional members. Nothing here forces one of
        ''' them to be set or keeps the two in step, and each is written only when it is not
        ''' Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public Property CompressedBytes() As Byte()
            Get
                Return Me.CompressedBytesField
            End Get
            Set(ByVal value As Byte())
                If (Object.ReferenceEquals(Me.CompressedBytesField, value) <> true) Then
                    Me.CompressedBytesField = value
                    Me.RaisePropertyChanged("CompressedBytes")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' ConvertTo, Color, Duplex, Enveloping, Borderless, HeavyPaper and PaymentForm are
        ''' required value members. They are always written, including a False or 0, and must be
        ''' present when reading.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(isrequired:=true, Order:=6)>  _
        Public Property ConvertTo() As Integer
            Get
                Return Me.ConvertToField
            End Get
            Set(ByVal value As Integer)
                If (Me.ConvertToField.Equals(value) <> true) Then
                    Me.ConvertToField = value
                    Me.RaisePropertyChanged("ConvertTo")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' The DataContractSerializer reads members in Order sequence, so Color at 7 must follow
        ''' ConvertTo at 6 and precede Duplex at 8. An element that arrives out of place is not
        ''' matched, and for a required member this ends in a SerializationException.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(isrequired:=true, Order:=7)>  _
        Public Property Color() As Boolean
            Get
                Return Me.ColorField
            End Get
            Set(ByVal value As Boolean)
                If (Me.ColorField.Equals(value) <> true) Then
                    Me.ColorField = value
                    Me.RaisePropertyChanged("Color")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(isrequired:=true, Order:=8)>  _
        Public Property Duplex() As Boolean
            Get
                Return Me.DuplexField
            End Get
            Set(ByVal value As Boolean)
                If (Me.DuplexField.Equals(value) <> true) Then
                    Me.DuplexField = value
                    Me.RaisePropertyChanged("Duplex")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(isrequired:=true, Order:=9)>  _
        Public Property Enveloping() As Integer
            Get
                Return Me.EnvelopingField
            End Get
            Set(ByVal value As Integer)
                If (Me.EnvelopingField.Equals(value) <> true) Then
                    Me.EnvelopingField = value
                    Me.RaisePropertyChanged("Enveloping")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' The Signature is held by reference. Editing its properties later raises that object's
        ''' own PropertyChanged, not this File's, because only replacing the whole reference is
        ''' detected here.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=10)>  _
        Public Property Signature() As Signature
            Get
                Return Me.SignatureField
            End Get
            Set(ByVal value As Signature)
                If (Object.ReferenceEquals(Me.SignatureField, value) <> true) Then
                    Me.SignatureField = value
                    Me.RaisePropertyChanged("Signature")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Like Signature, NotePaper is omitted when Nothing. When it is set, its Weight is
        ''' required inside the nested element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=11)>  _
        Public Property NotePaper() As NotePaper
            Get
                Return Me.NotePaperField
            End Get
            Set(ByVal value As NotePaper)
                If (Object.ReferenceEquals(Me.NotePaperField, value) <> true) Then
                    Me.NotePaperField = value
                    Me.RaisePropertyChanged("NotePaper")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(isrequired:=true, Order:=12)>  _
        Public Property Borderless() As Boolean
            Get
                Return Me.BorderlessField
            End Get
            Set(ByVal value As Boolean)
                If (Me.BorderlessField.Equals(value) <> true) Then
                    Me.BorderlessField = value
                    Me.RaisePropertyChanged("Borderless")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(isrequired:=true, Order:=13)>  _
        Public Property HeavyPaper() As Boolean
            Get
                Return Me.HeavyPaperField
            End Get
            Set(ByVal value As Boolean)
                If (Me.HeavyPaperField.Equals(value) <> true) Then
                    Me.HeavyPaperField = value
                    Me.RaisePropertyChanged("HeavyPaper")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(isrequired:=true, Order:=14)>  _
        Public Property PaymentForm() As Integer
            Get
                Return Me.PaymentFormField
            End Get
            Set(ByVal value As Integer)
                If (Me.PaymentFormField.Equals(value) <> true) Then
                    Me.PaymentFormField = value
                    Me.RaisePropertyChanged("PaymentForm")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' A Nothing list is left out, while an empty ArrayOfJobAttachment is written as an empty
        ''' element with no Attachment children. Adding or removing items does not raise this File's
        ''' PropertyChanged.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=15)>  _
        Public Property Attachments() As ArrayOfJobAttachment
            Get
                Return Me.AttachmentsField
            End Get
            Set(ByVal value As ArrayOfJobAttachment)
                If (Object.ReferenceEquals(Me.AttachmentsField, value) <> true) Then
                    Me.AttachmentsField = value
                    Me.RaisePropertyChanged("Attachments")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Handlers run synchronously inside the setter after the field has already been updated. A
        ''' slow handler delays the caller, and a throwing handler surfaces in the caller while the
        ''' new value stays stored.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Protected so a subclass can report changes. RaiseEvent does nothing when no handler is
        ''' attached, so the setters can call this unconditionally.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Carries the signing details nested in a File, which omits it when Nothing. Its members
    ''' follow the same change-notification and ordering rules as File, with Type, which has no
    ''' Order and so defaults to -1, written first.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Signature", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class Signature
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Plays the same role as in File: it holds unmatched incoming elements of the Signature
        ''' element for re-serialization.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' TypeField and ZoomField are the only required members of Signature. They are always
        ''' written, 0 included, and their absence when reading is an error.
        ''' </summary>
        Private TypeField As Integer
        
        ''' <summary>
        ''' Position and Tag are free-form strings. Nothing here parses or validates them, and a
        ''' Nothing value omits the element.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PositionField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TagField As String
        
        Private ZoomField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NameField As String
        
        ''' <summary>
        ''' Image, Data, CompressedImage and CompressedData are four separate optional byte arrays.
        ''' The class neither compresses nor checks any of them, and each is sent only when it is
        ''' not Nothing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ImageField As Byte()
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DataField As Byte()
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CompressedImageField As Byte()
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CompressedDataField As Byte()
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ImageSignatureField As String
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(isrequired:=true)>  _
        Public Property Type() As Integer
            Get
                Return Me.TypeField
            End Get
            Set(ByVal value As Integer)
                ' Integer Equals compares by value, so assigning the current Type again leaves the
                ' field untouched and raises nothing.
                If (Me.TypeField.Equals(value) <> true) Then
                    Me.TypeField = value
                    Me.RaisePropertyChanged("Type")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property Position() As String
            Get
                Return Me.PositionField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.PositionField, value) <> true) Then
                    Me.PositionField = value
                    Me.RaisePropertyChanged("Position")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property Tag() As String
            Get
                Return Me.TagField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.TagField, value) <> true) Then
                    Me.TagField = value
                    Me.RaisePropertyChanged("Tag")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(isrequired:=true, Order:=3)>  _
        Public Property Zoom() As Integer
            Get
                Return Me.ZoomField
            End Get
            Set(ByVal value As Integer)
                ' Zoom is required, so an unset Zoom is still written as 0 rather than being left
                ' out.
                If (Me.ZoomField.Equals(value) <> true) Then
                    Me.ZoomField = value
                    Me.RaisePropertyChanged("Zoom")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' This Name belongs to the signature and is unrelated to NotePaper.Name, although both
        ''' elements are called Name in the same XML namespace.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Property Name() As String
            Get
                Return Me.NameField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.NameField, value) <> true) Then
                    Me.NameField = value
                    Me.RaisePropertyChanged("Name")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public Property Image() As Byte()
            Get
                Return Me.ImageField
            End Get
            Set(ByVal value As Byte())
                If (Object.ReferenceEquals(Me.ImageField, value) <> true) Then
                    Me.ImageField = value
                    Me.RaisePropertyChanged("Image")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public Property Data() As Byte()
            Get
                Return Me.DataField
            End Get
            Set(ByVal value As Byte())
                If (Object.ReferenceEquals(Me.DataField, value) <> true) Then
                    Me.DataField = value
                    Me.RaisePropertyChanged("Data")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public Property CompressedImage() As Byte()
            Get
                Return Me.CompressedImageField
            End Get
            Set(ByVal value As Byte())
                If (Object.ReferenceEquals(Me.CompressedImageField, value) <> true) Then
                    Me.CompressedImageField = value
                    Me.RaisePropertyChanged("CompressedImage")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=8)>  _
        Public Property CompressedData() As Byte()
            Get
                Return Me.CompressedDataField
            End Get
            Set(ByVal value As Byte())
                If (Object.ReferenceEquals(Me.CompressedDataField, value) <> true) Then
                    Me.CompressedDataField = value
                    Me.RaisePropertyChanged("CompressedData")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Order 9 makes ImageSignature the last Signature element. Like the other strings here, it
        ''' is compared by reference, so a new instance with the same text still notifies.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=9)>  _
        Public Property ImageSignature() As String
            Get
                Return Me.ImageSignatureField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.ImageSignatureField, value) <> true) Then
                    Me.ImageSignatureField = value
                    Me.RaisePropertyChanged("ImageSignature")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Describes the paper for a File. Neither member declares an Order, so both share the default
    ''' -1 and the serializer falls back to alphabetical order, writing Name before Weight.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="NotePaper", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class NotePaper
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NameField As String
        
        ''' <summary>
        ''' Weight is required while Name is optional, so a NotePaper read from XML without a Weight
        ''' element fails even if Name is present.
        ''' </summary>
        Private WeightField As Integer
        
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
        Public Property Name() As String
            Get
                Return Me.NameField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.NameField, value) <> true) Then
                    Me.NameField = value
                    Me.RaisePropertyChanged("Name")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(isrequired:=true)>  _
        Public Property Weight() As Integer
            Get
                Return Me.WeightField
            End Get
            Set(ByVal value As Integer)
                If (Me.WeightField.Equals(value) <> true) Then
                    Me.WeightField = value
                    Me.RaisePropertyChanged("Weight")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Serializes as a list whose items are each written as an Attachment element in the shared
    ''' namespace. Inheriting List(Of JobAttachment) gives the usual Add, Remove and indexer, but
    ''' list changes raise no PropertyChanged anywhere.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.CollectionDataContractAttribute(Name:="ArrayOfJobAttachment", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", ItemName:="Attachment"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class ArrayOfJobAttachment
        Inherits System.Collections.Generic.List(Of JobAttachment)
    End Class
    
    ''' <summary>
    ''' One entry of ArrayOfJobAttachment. Title has no Order and is written first, followed by
    ''' members 1 to 5, of which Method and Count are required.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="JobAttachment", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class JobAttachment
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TitleField As String
        
        ''' <summary>
        ''' Attachment and CompressedAttachment are independent byte arrays held by reference.
        ''' ServerSideAttachment is a separate optional string, and nothing here requires exactly
        ''' one of the three to be set.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private AttachmentField As Byte()
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CompressedAttachmentField As Byte()
        
        Private MethodField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ServerSideAttachmentField As String
        
        ''' <summary>
        ''' CountField is a serialized Integer of its own. It is not tied to how many items the
        ''' enclosing ArrayOfJobAttachment holds, which the List's separate Count property reports.
        ''' </summary>
        Private CountField As Integer
        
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
        Public Property Title() As String
            Get
                Return Me.TitleField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.TitleField, value) <> true) Then
                    Me.TitleField = value
                    Me.RaisePropertyChanged("Title")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property Attachment() As Byte()
            Get
                Return Me.AttachmentField
            End Get
            Set(ByVal value As Byte())
                If (Object.ReferenceEquals(Me.AttachmentField, value) <> true) Then
                    Me.AttachmentField = value
                    Me.RaisePropertyChanged("Attachment")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property CompressedAttachment() As Byte()
            Get
                Return Me.CompressedAttachmentField
            End Get
            Set(ByVal value As Byte())
                If (Object.ReferenceEquals(Me.CompressedAttachmentField, value) <> true) Then
                    Me.CompressedAttachmentField = value
                    Me.RaisePropertyChanged("CompressedAttachment")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Method is required, so an unset Method is written as 0 and a missing Method element
        ''' fails deserialization.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(isrequired:=true, Order:=3)>  _
        Public Property Method() As Integer
            Get
                Return Me.MethodField
            End Get
            Set(ByVal value As Integer)
                If (Me.MethodField.Equals(value) <> true) Then
                    Me.MethodField = value
                    Me.RaisePropertyChanged("Method")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Property ServerSideAttachment() As String
            Get
                Return Me.ServerSideAttachmentField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.ServerSideAttachmentField, value) <> true) Then
                    Me.ServerSideAttachmentField = value
                    Me.RaisePropertyChanged("ServerSideAttachment")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(isrequired:=true, Order:=5)>  _
        Public Property Count() As Integer
            Get
                Return Me.CountField
            End Get
            Set(ByVal value As Integer)
                If (Me.CountField.Equals(value) <> true) Then
                    Me.CountField = value
                    Me.RaisePropertyChanged("Count")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' The reply to job creation. Result, which has no Order and is written first, and JobId are
    ''' optional references, while Contingent, Price and PriceVAT are required Doubles, so a reply
    ''' missing any of those three fails to deserialize.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="CreateJob_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class CreateJob_Response
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ResultField As Result
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private JobIdField As String
        
        Private ContingentField As Double
        
        Private PriceField As Double
        
        Private PriceVATField As Double
        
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
        ''' Result is omitted when Nothing, and the setter detects only a replaced reference.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Result() As Result
            Get
                Return Me.ResultField
            End Get
            Set(ByVal value As Result)
                If (Object.ReferenceEquals(Me.ResultField, value) <> true) Then
                    Me.ResultField = value
                    Me.RaisePropertyChanged("Result")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property JobId() As String
            Get
                Return Me.JobIdField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.JobIdField, value) <> true) Then
                    Me.JobIdField = value
                    Me.RaisePropertyChanged("JobId")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(isrequired:=true, Order:=2)>  _
        Public Property Contingent() As Double
            Get
                Return Me.ContingentField
            End Get
            Set(ByVal value As Double)
                ' Double.Equals treats NaN as equal to NaN and 0.0 as equal to -0.0. Assigning NaN
                ' twice notifies once, and switching from 0.0 to -0.0 keeps the old value without
                ' notifying.
                If (Me.ContingentField.Equals(value) <> true) Then
                    Me.ContingentField = value
                    Me.RaisePropertyChanged("Contingent")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Price and PriceVAT are independent fields, and nothing here derives one from the other.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(isrequired:=true, Order:=3)>  _
        Public Property Price() As Double
            Get
                Return Me.PriceField
            End Get
            Set(ByVal value As Double)
                If (Me.PriceField.Equals(value) <> true) Then
                    Me.PriceField = value
                    Me.RaisePropertyChanged("Price")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(isrequired:=true, Order:=4)>  _
        Public Property PriceVAT() As Double
            Get
                Return Me.PriceVATField
            End Get
            Set(ByVal value As Double)
                If (Me.PriceVATField.Equals(value) <> true) Then
                    Me.PriceVATField = value
                    Me.RaisePropertyChanged("PriceVAT")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Shares the Result and JobId shape of CreateJob_Response, but Contingent is a Decimal here
    ''' and the price data comes as a nested Calculation object that is omitted when Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="CreateAdvertisingJob_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class CreateAdvertisingJob_Response
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ResultField As Result
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private JobIdField As String
        
        Private ContingentField As Decimal
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CalculationField As AdvertisingPrice
        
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
            Set(ByVal value As Result)
                If (Object.ReferenceEquals(Me.ResultField, value) <> true) Then
                    Me.ResultField = value
                    Me.RaisePropertyChanged("Result")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property JobId() As String
            Get
                Return Me.JobIdField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.JobIdField, value) <> true) Then
                    Me.JobIdField = value
                    Me.RaisePropertyChanged("JobId")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(isrequired:=true, Order:=2)>  _
        Public Property Contingent() As Decimal
            Get
                Return Me.ContingentField
            End Get
            Set(ByVal value As Decimal)
                ' Decimal.Equals compares numeric value only. Assigning 1.00 while the field holds
                ' 1.0 counts as no change, so the field keeps 1.0 with its original scale and no
                ' event is raised.
                If (Me.ContingentField.Equals(value) <> true) Then
                    Me.ContingentField = value
                    Me.RaisePropertyChanged("Contingent")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Property Calculation() As AdvertisingPrice
            Get
                Return Me.CalculationField
            End Get
            Set(ByVal value As AdvertisingPrice)
                ' Calculation is compared by reference, so changes made inside the held object do
                ' not raise this response's PropertyChanged.
                If (Object.ReferenceEquals(Me.CalculationField, value) <> true) Then
                    Me.CalculationField = value
                    Me.RaisePropertyChanged("Calculation")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
End Namespace
