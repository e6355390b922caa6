' Defines the serializable price structures exchanged with a remote web service, plus the reply to
' a batch-job creation call. AdvertisingPrice is the root: it holds integer counts and net, gross
' and VAT totals, and nests AdvertisingPriceExtended for its National and International parts,
' AdvertisingPriceProduction for production, a list of processing fees and a tailoring Price.
' Every nested branch ends in the Price leaf, which carries one net, gross and VAT triple. Every
' class carries a data contract attribute for the same XML namespace, so DataContractSerializer
' maps elements by name and Order, keeps unknown elements in ExtensionData for round-trips, and
' rejects input that lacks an IsRequired member. Each data member setter stores a value and raises
' PropertyChanged only when it differs from the stored one.
Imports System.ComponentModel

Namespace braraVio.Web.CCAPI
    
    ''' <summary>
    ''' The contract name and namespace fix the XML element identity, so renaming the class is
    ''' harmless but changing these arguments breaks matching with the service. Serializable
    ''' additionally allows formatter-based serialization, which is why optional fields below also
    ''' carry OptionalField.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="AdvertisingPrice", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class AdvertisingPrice
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' NonSerialized keeps the extension data out of formatter-based serialization.
        ''' DataContractSerializer fills it through the IExtensibleDataObject property instead, so
        ''' elements unknown to this contract survive a read-modify-write cycle.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Integer fields default to 0 in a new instance. Because the member is IsRequired, a
        ''' response missing the element makes deserialization throw rather than silently leaving 0.
        ''' </summary>
        Private RecipientsField As Integer
        
        Private EnvelopingField As Integer
        
        Private PostageSizeField As Integer
        
        ''' <summary>
        ''' OptionalField lets formatter deserialization accept streams lacking this field; on the
        ''' data contract side the member is omitted on write whenever it is Nothing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NationalField As AdvertisingPriceExtended
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private InternationalField As AdvertisingPriceExtended
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ProductionField As AdvertisingPriceProduction
        
        ''' <summary>
        ''' Price, PriceVAT and VAT are stored exactly as received or assigned; nothing in this
        ''' class computes one from the others, so callers that change one must keep the others
        ''' consistent themselves.
        ''' </summary>
        Private PriceField As Decimal
        
        Private PriceVATField As Decimal
        
        Private VATField As Decimal
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ProcessingFeesField As ArrayOfAdvertisingPriceProcessingFee
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TailoringField As Price
        
        ''' <summary>
        ''' Browsable(false) hides the member from designer property grids. The setter raises no
        ''' PropertyChanged, unlike every data member setter in this class.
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
        ''' A member without Order is written before all members that have one, so the element
        ''' sequence is Recipients, then Enveloping (1) through Tailoring (10).
        ''' DataContractSerializer reads in that sequence too; elements arriving out of order are
        ''' not matched to their members.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property Recipients() As Integer
            Get
                Return Me.RecipientsField
            End Get
            Set
                ' Equals on an Integer compares values, so assigning 500 when the field already
                ' holds 500 changes nothing and raises no event.
                If (Me.RecipientsField.Equals(value) = false) Then
                    Me.RecipientsField = value
                    Me.RaisePropertyChanged("Recipients")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=1)>  _
        Public Property Enveloping() As Integer
            Get
                Return Me.EnvelopingField
            End Get
            Set
                If (Me.EnvelopingField.Equals(value) = false) Then
                    Me.EnvelopingField = value
                    Me.RaisePropertyChanged("Enveloping")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=2)>  _
        Public Property PostageSize() As Integer
            Get
                Return Me.PostageSizeField
            End Get
            Set
                If (Me.PostageSizeField.Equals(value) = false) Then
                    Me.PostageSizeField = value
                    Me.RaisePropertyChanged("PostageSize")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' EmitDefaultValue false drops the element when the value is Nothing. On read, an absent
        ''' element leaves the property Nothing, so callers must check National before reading its
        ''' members.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Property National() As AdvertisingPriceExtended
            Get
                Return Me.NationalField
            End Get
            Set
                ' ReferenceEquals compares instances, not content: a new AdvertisingPriceExtended
                ' with identical values still replaces the field and raises the event. Changing
                ' properties of the existing instance raises events only on that nested object,
                ' not here.
                If (Object.ReferenceEquals(Me.NationalField, value) = false) Then
                    Me.NationalField = value
                    Me.RaisePropertyChanged("National")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Property International() As AdvertisingPriceExtended
            Get
                Return Me.InternationalField
            End Get
            Set
                If (Object.ReferenceEquals(Me.InternationalField, value) = false) Then
                    Me.InternationalField = value
                    Me.RaisePropertyChanged("International")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public Property Production() As AdvertisingPriceProduction
            Get
                Return Me.ProductionField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ProductionField, value) = false) Then
                    Me.ProductionField = value
                    Me.RaisePropertyChanged("Production")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=6)>  _
        Public Property Price() As Decimal
            Get
                Return Me.PriceField
            End Get
            Set
                ' Decimal.Equals compares numeric value and ignores scale, so replacing 1.0 with
                ' 1.00 counts as equal; the field keeps 1.0 and no event is raised.
                If (Me.PriceField.Equals(value) = false) Then
                    Me.PriceField = value
                    Me.RaisePropertyChanged("Price")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=7)>  _
        Public Property PriceVAT() As Decimal
            Get
                Return Me.PriceVATField
            End Get
            Set
                If (Me.PriceVATField.Equals(value) = false) Then
                    Me.PriceVATField = value
                    Me.RaisePropertyChanged("PriceVAT")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=8)>  _
        Public Property VAT() As Decimal
            Get
                Return Me.VATField
            End Get
            Set
                If (Me.VATField.Equals(value) = false) Then
                    Me.VATField = value
                    Me.RaisePropertyChanged("VAT")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' The property raises PropertyChanged only when the whole list object is replaced. Adding
        ''' or removing fees on the current list goes unnoticed here, because the list type is a
        ''' plain List subclass.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=9)>  _
        Public Property ProcessingFees() As ArrayOfAdvertisingPriceProcessingFee
            Get
                Return Me.ProcessingFeesField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ProcessingFeesField, value) = false) Then
                    Me.ProcessingFeesField = value
                    Me.RaisePropertyChanged("ProcessingFees")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Tailoring reuses the Price leaf, so it carries its own net, gross and VAT triple
        ''' separate from the totals above.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=10)>  _
        Public Property Tailoring() As Price
            Get
                Return Me.TailoringField
            End Get
            Set
                If (Object.ReferenceEquals(Me.TailoringField, value) = false) Then
                    Me.TailoringField = value
                    Me.RaisePropertyChanged("Tailoring")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Listeners receive the property name passed to RaisePropertyChanged, which matches the
        ''' property rather than the backing field.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' RaiseEvent does nothing when no handler is attached. Handlers run synchronously on the
        ''' setter's thread before the setter returns, and Protected access lets derived classes
        ''' raise the event for their own members.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Holds the Recipients and Weight figures of one AdvertisingPrice branch with its optional
    ''' Postage and Price amounts, and an optional Single breakdown.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="AdvertisingPriceExtended", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class AdvertisingPriceExtended
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        Private RecipientsField As Integer
        
        Private WeightField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PostageField As Price
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PriceField As Price
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private SingleField As AdvertisingPriceExtendedSub
        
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
        ''' Recipients and Weight both lack an Order, and members sharing an order level are written
        ''' alphabetically. The sequence is therefore Recipients, Weight, Postage (2), Price (3),
        ''' Single (4); the unused Order 1 does not matter because only relative order counts.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property Recipients() As Integer
            Get
                Return Me.RecipientsField
            End Get
            Set
                If (Me.RecipientsField.Equals(value) = false) Then
                    Me.RecipientsField = value
                    Me.RaisePropertyChanged("Recipients")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property Weight() As Integer
            Get
                Return Me.WeightField
            End Get
            Set
                If (Me.WeightField.Equals(value) = false) Then
                    Me.WeightField = value
                    Me.RaisePropertyChanged("Weight")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Postage and Price are separate Price instances, each with its own net, gross and VAT
        ''' triple. Either may be Nothing after deserialization because both are optional.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property Postage() As Price
            Get
                Return Me.PostageField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PostageField, value) = false) Then
                    Me.PostageField = value
                    Me.RaisePropertyChanged("Postage")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Property Price() As Price
            Get
                Return Me.PriceField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PriceField, value) = false) Then
                    Me.PriceField = value
                    Me.RaisePropertyChanged("Price")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Brackets are needed because Single is a Visual Basic keyword. The data member name is
        ''' taken from the property, so the element is still named Single.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Property [Single]() As AdvertisingPriceExtendedSub
            Get
                Return Me.SingleField
            End Get
            Set
                If (Object.ReferenceEquals(Me.SingleField, value) = false) Then
                    Me.SingleField = value
                    ' The event name is passed without brackets, so bindings must listen for
                    ' Single.
                    Me.RaisePropertyChanged("Single")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Describes production with Weight and Pages, an optional Price, and an optional Single
    ''' breakdown of type AdvertisingPriceProductionSub that repeats Weight, Pages and Price but has
    ''' no further nesting.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="AdvertisingPriceProduction", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class AdvertisingPriceProduction
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        Private WeightField As Integer
        
        Private PagesField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PriceField As Price
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private SingleField As AdvertisingPriceProductionSub
        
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
        ''' Weight comes first because it has no Order, followed by Pages (1), Price (2) and Single
        ''' (3).
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property Weight() As Integer
            Get
                Return Me.WeightField
            End Get
            Set
                If (Me.WeightField.Equals(value) = false) Then
                    Me.WeightField = value
                    Me.RaisePropertyChanged("Weight")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=1)>  _
        Public Property Pages() As Integer
            Get
                Return Me.PagesField
            End Get
            Set
                If (Me.PagesField.Equals(value) = false) Then
                    Me.PagesField = value
                    Me.RaisePropertyChanged("Pages")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property Price() As Price
            Get
                Return Me.PriceField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PriceField, value) = false) Then
                    Me.PriceField = value
                    Me.RaisePropertyChanged("Price")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Brackets escape the Single keyword here as well; the element and the event name are both
        ''' Single.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public Property [Single]() As AdvertisingPriceProductionSub
            Get
                Return Me.SingleField
            End Get
            Set
                If (Object.ReferenceEquals(Me.SingleField, value) = false) Then
                    Me.SingleField = value
                    Me.RaisePropertyChanged("Single")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Price is the leaf that every other price branch in this namespace refers to. It has no
    ''' nested references, so replacing a Price instance never reaches deeper objects.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Price", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class Price
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' The backing field and property are called PriceMember, while the Name argument on the
        ''' data member keeps the XML element named Price. Removing that Name argument would rename
        ''' the element and break matching with the service.
        ''' </summary>
        Private PriceMemberField As Decimal
        
        Private PriceVATField As Decimal
        
        Private VATField As Decimal
        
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
        ''' None of the three members has an Order, so they are written alphabetically by data
        ''' member name: Price, PriceVAT, VAT. All three are required, so a Price element missing
        ''' any of them fails deserialization.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Name:="Price", IsRequired:=true)>  _
        Public Property PriceMember() As Decimal
            Get
                Return Me.PriceMemberField
            End Get
            Set
                If (Me.PriceMemberField.Equals(value) = false) Then
                    Me.PriceMemberField = value
                    ' The event reports PriceMember, the property name, not the element name
                    ' Price, so bindings must refer to PriceMember.
                    Me.RaisePropertyChanged("PriceMember")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property PriceVAT() As Decimal
            Get
                Return Me.PriceVATField
            End Get
            Set
                If (Me.PriceVATField.Equals(value) = false) Then
                    Me.PriceVATField = value
                    Me.RaisePropertyChanged("PriceVAT")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property VAT() As Decimal
            Get
                Return Me.VATField
            End Get
            Set
                If (Me.VATField.Equals(value) = false) Then
                    Me.VATField = value
                    Me.RaisePropertyChanged("VAT")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' ItemName makes each entry appear as a ProcessingFee element inside the
    ''' ArrayOfAdvertisingPriceProcessingFee element. An empty list is still written as an empty
    ''' element, whereas a Nothing list on AdvertisingPrice is omitted entirely.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.CollectionDataContractAttribute(Name:="ArrayOfAdvertisingPriceProcessingFee", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", ItemName:="ProcessingFee")>  _
    Public Class ArrayOfAdvertisingPriceProcessingFee
        Inherits System.Collections.Generic.List(Of AdvertisingPriceProcessingFee)
    End Class
    
    ''' <summary>
    ''' Both members are optional and unordered, so Postage is written before Price alphabetically.
    ''' With no required member, an empty element deserializes into an instance whose Postage and
    ''' Price are both Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="AdvertisingPriceExtendedSub", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class AdvertisingPriceExtendedSub
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PostageField As Price
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PriceField As Price
        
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
        ''' When Postage is Nothing the element is left out, and reading it back yields Nothing
        ''' again rather than a zero Price.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Postage() As Price
            Get
                Return Me.PostageField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PostageField, value) = false) Then
                    Me.PostageField = value
                    Me.RaisePropertyChanged("Postage")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Price() As Price
            Get
                Return Me.PriceField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PriceField, value) = false) Then
                    Me.PriceField = value
                    Me.RaisePropertyChanged("Price")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Weight and Pages are required integers here as well, so a Single element on
    ''' AdvertisingPriceProduction must carry both even when its Price is absent.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="AdvertisingPriceProductionSub", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class AdvertisingPriceProductionSub
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        Private WeightField As Integer
        
        Private PagesField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PriceField As Price
        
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
        Public Property Weight() As Integer
            Get
                Return Me.WeightField
            End Get
            Set
                If (Me.WeightField.Equals(value) = false) Then
                    Me.WeightField = value
                    Me.RaisePropertyChanged("Weight")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' The sequence on the wire is Weight, Pages (1), Price (2).
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=1)>  _
        Public Property Pages() As Integer
            Get
                Return Me.PagesField
            End Get
            Set
                If (Me.PagesField.Equals(value) = false) Then
                    Me.PagesField = value
                    Me.RaisePropertyChanged("Pages")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property Price() As Price
            Get
                Return Me.PriceField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PriceField, value) = false) Then
                    Me.PriceField = value
                    Me.RaisePropertyChanged("Price")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' One fee entry with an optional Title followed by an optional Price. With no required member,
    ''' an entry may arrive with either or both missing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="AdvertisingPriceProcessingFee", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class AdvertisingPriceProcessingFee
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TitleField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PriceField As Price
        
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
            Set
                ' Strings are compared by reference here, not by content, so assigning an equal
                ' title held in a different string instance still replaces the field and raises
                ' the event.
                If (Object.ReferenceEquals(Me.TitleField, value) = false) Then
                    Me.TitleField = value
                    Me.RaisePropertyChanged("Title")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property Price() As Price
            Get
                Return Me.PriceField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PriceField, value) = false) Then
                    Me.PriceField = value
                    Me.RaisePropertyChanged("Price")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Carries the outcome of creating a batch job: optional Result and JobId followed by required
    ''' Contingent, Price and PriceVAT. The amounts here are Double rather than Decimal as in Price,
    ''' so combining them with Price values needs an explicit conversion such as CDec.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="CreateBatchJob_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class CreateBatchJob_Response
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Result is optional, so it is Nothing when the element is absent; code reading the
        ''' response must check it before use.
        ''' </summary>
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
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Result() As Result
            Get
                Return Me.ResultField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ResultField, value) = false) Then
                    Me.ResultField = value
                    Me.RaisePropertyChanged("Result")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' JobId is optional and omitted on write when Nothing. A response without it leaves the
        ''' property Nothing, so callers must check it before passing the identifier on.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property JobId() As String
            Get
                Return Me.JobIdField
            End Get
            Set
                If (Object.ReferenceEquals(Me.JobIdField, value) = false) Then
                    Me.JobIdField = value
                    Me.RaisePropertyChanged("JobId")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Contingent, Price and PriceVAT are required, so a response lacking any of them fails
        ''' deserialization rather than defaulting to 0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=2)>  _
        Public Property Contingent() As Double
            Get
                Return Me.ContingentField
            End Get
            Set
                ' Double.Equals treats NaN as equal to NaN and 0.0 as equal to -0.0. Assigning NaN
                ' twice therefore raises the event only once, and replacing 0.0 with -0.0 keeps
                ' 0.0 without an event.
                If (Me.ContingentField.Equals(value) = false) Then
                    Me.ContingentField = value
                    Me.RaisePropertyChanged("Contingent")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=3)>  _
        Public Property Price() As Double
            Get
                Return Me.PriceField
            End Get
            Set
                If (Me.PriceField.Equals(value) = false) Then
                    Me.PriceField = value
                    Me.RaisePropertyChanged("Price")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=4)>  _
        Public Property PriceVAT() As Double
            Get
                Return Me.PriceVATField
            End Get
            Set
                If (Me.PriceVATField.Equals(value) = false) Then
                    Me.PriceVATField = value
                    Me.RaisePropertyChanged("PriceVAT")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' The same pattern as in the other classes: no handler means no effect, and handlers run
        ''' before the setter returns.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
