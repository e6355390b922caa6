' Defines the response messages of a remote pricing and method-lookup service, shaped for the
' DataContractSerializer under one shared XML namespace. Each response pairs a Result object with
' its payload: plain doubles for prices and contingents, an AdvertisingPrice for advertising-job
' calculations, or an array of BaseMethod subclasses for the available-method lists. Every data
' property setter compares the incoming value with the stored one and raises PropertyChanged only
' when it differs, so bound views refresh once per real change. Elements the service sends that no
' member maps to are kept in ExtensionData and written back when the object is serialized again.
' BaseMethod names its five subclasses as known types so polymorphic entries deserialize.
Namespace braraVio.Web.CCAPI
   
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="CalculateAdvertisingJob_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
     System.SerializableAttribute()>  _
    Partial Public Class CalculateAdvertisingJob_Response
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Keeps any XML elements the deserializer read but could not map to a declared member, so
        ''' a response passed back out still carries them; NonSerialized leaves it out when the
        ''' object goes through the formatter path enabled by SerializableAttribute.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField only affects the SerializableAttribute formatter path, letting a stream
        ''' that lacks this field still load with the field left Nothing; the data-contract rules
        ''' come from the DataMember attribute on the property.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ResultField As braraVio.Web.CCAPI.Result
        
        ''' <summary>
        ''' Holds the calculation payload as one AdvertisingPrice object; its contents are defined
        ''' by that type, and this class only stores and exposes the reference.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CalculationField As braraVio.Web.CCAPI.AdvertisingPrice
        
        ''' <summary>
        ''' A Double cannot be Nothing, so before any assignment it reads as 0.0, which looks the
        ''' same as a contingent of zero.
        ''' </summary>
        Private ContingentField As Double
        
        ''' <summary>
        ''' Browsable(False) keeps this out of property grids; the setter stores the value directly
        ''' with no comparison and raises no PropertyChanged, unlike every data property in this
        ''' class.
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
        ''' Without an Order, Result is written first, ahead of the ordered members;
        ''' EmitDefaultValue False drops the element entirely when Result is Nothing, and a message
        ''' without it deserializes with Result left Nothing, so reading members of Result needs a
        ''' Nothing check.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Result() As braraVio.Web.CCAPI.Result
            Get
                Return Me.ResultField
            End Get
            Set
                ' The test is on reference identity: assigning the instance already stored does
                ' nothing, while any other instance, even one with identical contents, is stored
                ' and announced.
                If (Object.ReferenceEquals(Me.ResultField, value) <> true) Then
                    Me.ResultField = value
                    ' The event fires after the field is written, so a handler that reads Result
                    ' back sees the new object.
                    Me.RaisePropertyChanged("Result")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Order 1 puts Calculation after Result and before Contingent in the XML; as with Result,
        ''' Nothing is omitted rather than written as a nil element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property Calculation() As braraVio.Web.CCAPI.AdvertisingPrice
            Get
                Return Me.CalculationField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CalculationField, value) <> true) Then
                    Me.CalculationField = value
                    Me.RaisePropertyChanged("Calculation")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' IsRequired True makes the deserializer throw a SerializationException if the Contingent
        ''' element is absent, and because EmitDefaultValue is left at True the value is always
        ''' written, so a 0.0 still appears on output.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=2)>  _
        Public Property Contingent() As Double
            Get
                Return Me.ContingentField
            End Get
            Set
                ' Double.Equals counts two NaNs as equal and 0.0 as equal to -0.0, so storing 5.0
                ' over 5.0, NaN over NaN, or -0.0 over 0.0 changes nothing and raises no event,
                ' while 5.0 over 4.5 stores and notifies once.
                If (Me.ContingentField.Equals(value) <> true) Then
                    Me.ContingentField = value
                    Me.RaisePropertyChanged("Contingent")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Handlers receive this object as sender and the property name exactly as the setters pass
        ''' it, such as "Contingent", so a handler can filter on that string.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Raises the event synchronously on the caller's thread; RaiseEvent does nothing when no
        ''' handler is attached, so no null check is needed before it.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="CalculateAdvertisingJobInput_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
     System.SerializableAttribute()>  _
    Partial Public Class CalculateAdvertisingJobInput_Response
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Same members, attributes and wire order as CalculateAdvertisingJob_Response, Result,
        ''' then Calculation, then Contingent, under its own contract name; the two classes share no
        ''' base type, so a change to one leaves the other as it is.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ResultField As braraVio.Web.CCAPI.Result
        
        ''' <summary>
        ''' Declared as AdvertisingPrice like the other advertising-job response, so code reading
        ''' either response's Calculation gets the same type.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CalculationField As braraVio.Web.CCAPI.AdvertisingPrice
        
        Private ContingentField As Double
        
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
        Public Property Result() As braraVio.Web.CCAPI.Result
            Get
                Return Me.ResultField
            End Get
            Set
                ' Reference identity decides here too: re-setting the stored Result raises
                ' nothing, while a fresh Result with the same content raises "Result".
                If (Object.ReferenceEquals(Me.ResultField, value) <> true) Then
                    Me.ResultField = value
                    Me.RaisePropertyChanged("Result")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property Calculation() As braraVio.Web.CCAPI.AdvertisingPrice
            Get
                Return Me.CalculationField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CalculationField, value) <> true) Then
                    Me.CalculationField = value
                    Me.RaisePropertyChanged("Calculation")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Required and always emitted, so a response without Contingent fails to load instead of
        ''' yielding 0.0, whereas an instance never assigned a value sends 0.0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=2)>  _
        Public Property Contingent() As Double
            Get
                Return Me.ContingentField
            End Get
            Set
                ' Comparison is by value through Double.Equals: starting from the default 0.0,
                ' assigning 3.0, then 3.0 again, then 2.0 raises exactly two events.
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
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="CalculatePrice_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
     System.SerializableAttribute()>  _
    Partial Public Class CalculatePrice_Response
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ResultField As braraVio.Web.CCAPI.Result
        
        ''' <summary>
        ''' Price and PriceVAT are stored independently; nothing here derives one from the other, so
        ''' each holds exactly what the service sent and no relation between them is enforced.
        ''' </summary>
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
        Public Property Result() As braraVio.Web.CCAPI.Result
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
        ''' Orders 1 and 2 place Price before PriceVAT, both after Result; IsRequired True means a
        ''' response lacking either element fails deserialization, and both are always written, zero
        ''' included.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=1)>  _
        Public Property Price() As Double
            Get
                Return Me.PriceField
            End Get
            Set
                ' Setting Price to 19.99 while it already holds 19.99 raises nothing, and setting
                ' it to 20.0 stores and raises "Price"; values that differ only through rounding,
                ' such as 0.1 + 0.2 against 0.3, count as different and notify.
                If (Me.PriceField.Equals(value) <> true) Then
                    Me.PriceField = value
                    Me.RaisePropertyChanged("Price")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=2)>  _
        Public Property PriceVAT() As Double
            Get
                Return Me.PriceVATField
            End Get
            Set
                ' PriceVAT is checked on its own, so updating both prices raises two separate
                ' events, one per name, in the order the properties are assigned.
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
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="CalculatePriceInput_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
     System.SerializableAttribute()>  _
    Partial Public Class CalculatePriceInput_Response
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Mirrors CalculatePrice_Response member for member and in wire order; only the contract
        ''' name differs, and the two share no base type.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ResultField As braraVio.Web.CCAPI.Result
        
        ''' <summary>
        ''' Zero by default, but since IsRequired forces the element to be present on
        ''' deserialization, a 0.0 after a successful load comes from the message itself rather than
        ''' from a missing element.
        ''' </summary>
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
        Public Property Result() As braraVio.Web.CCAPI.Result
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
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=1)>  _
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
        
        ''' <summary>
        ''' Order 2 keeps PriceVAT after Price; changing either Order value changes the element
        ''' sequence this contract writes and expects to read.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=2)>  _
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
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GetContingent_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
     System.SerializableAttribute()>  _
    Partial Public Class GetContingent_Response
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' The smallest response here: a Result plus one required Contingent, with no object
        ''' payload.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ResultField As braraVio.Web.CCAPI.Result
        
        Private ContingentField As Double
        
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
        Public Property Result() As braraVio.Web.CCAPI.Result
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
        ''' Contingent sits at Order 1 in this response but at Order 2 in the two advertising-job
        ''' responses, where Calculation comes between; each contract fixes its own element
        ''' positions.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=1)>  _
        Public Property Contingent() As Double
            Get
                Return Me.ContingentField
            End Get
            Set
                ' Same value rule as the other Contingent setters: assigning the stored number
                ' again raises no event.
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
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GetAvailableEnvelopingMethods_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
     System.SerializableAttribute()>  _
    Partial Public Class GetAvailableEnvelopingMethods_Response
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Carries the list of available enveloping methods as an array of EnvelopingMethod next to
        ''' the usual Result.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ResultField As braraVio.Web.CCAPI.Result
        
        ''' <summary>
        ''' Typed as EnvelopingMethod rather than BaseMethod, so each element is an EnvelopingMethod
        ''' carrying only the inherited Code and Description.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private MethodsField() As braraVio.Web.CCAPI.EnvelopingMethod
        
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
        Public Property Result() As braraVio.Web.CCAPI.Result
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
        ''' EmitDefaultValue False omits Methods when it is Nothing, while an empty array is still
        ''' written as an empty element, so after a round trip Nothing and an empty array stay
        ''' distinct.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property Methods() As braraVio.Web.CCAPI.EnvelopingMethod()
            Get
                Return Me.MethodsField
            End Get
            Set
                ' Only replacing the array raises "Methods": assigning into a slot of the current
                ' array, or changing an element's Code, keeps this reference the same, so this
                ' class raises nothing, and element edits surface only through each element's own
                ' PropertyChanged.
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
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="EnvelopingMethod", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
     System.SerializableAttribute()>  _
    Partial Public Class EnvelopingMethod
        Inherits braraVio.Web.CCAPI.BaseMethod
        
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="BaseMethod", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(braraVio.Web.CCAPI.PaperMethod)),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(braraVio.Web.CCAPI.ConvertMethod)),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(braraVio.Web.CCAPI.DeliverByMethod)),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(braraVio.Web.CCAPI.EnvelopingMethod)),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(braraVio.Web.CCAPI.AttachmentMethod))>  _
    Partial Public Class BaseMethod
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' KnownType lists the five subclasses so the serializer accepts any of them where
        ''' BaseMethod is declared, telling them apart by the type attribute in the XML; none of the
        ''' subclasses adds a member, so they differ only in contract name and share Code and
        ''' Description.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' An Integer defaults to 0, so a method never given a code reports 0.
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
        ''' Required on input, and since an Integer is never Nothing and EmitDefaultValue stays
        ''' True, Code is always written; with neither member ordered, Code precedes Description
        ''' alphabetically.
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
        
        ''' <summary>
        ''' Optional: EmitDefaultValue False omits a Nothing Description, and a missing element
        ''' leaves it Nothing, so reading it needs a Nothing check.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Description() As String
            Get
                Return Me.DescriptionField
            End Get
            Set
                ' Strings are compared by reference, not by text: re-assigning the stored instance
                ' raises nothing, but a string built at run time with the same characters is
                ' another object and still raises "Description".
                If (Object.ReferenceEquals(Me.DescriptionField, value) <> true) Then
                    Me.DescriptionField = value
                    Me.RaisePropertyChanged("Description")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Declared once here and inherited by all five subclasses, so a handler on a PaperMethod
        ''' or ConvertMethod receives that subclass instance as sender.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="PaperMethod", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
     System.SerializableAttribute()>  _
    Partial Public Class PaperMethod
        Inherits braraVio.Web.CCAPI.BaseMethod
        
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="ConvertMethod", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
     System.SerializableAttribute()>  _
    Partial Public Class ConvertMethod
        Inherits braraVio.Web.CCAPI.BaseMethod
        
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="DeliverByMethod", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
     System.SerializableAttribute()>  _
    Partial Public Class DeliverByMethod
        Inherits braraVio.Web.CCAPI.BaseMethod
        
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="AttachmentMethod", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
     System.SerializableAttribute()>  _
    Partial Public Class AttachmentMethod
        Inherits braraVio.Web.CCAPI.BaseMethod
        
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GetAvailablePaperMethods_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
     System.SerializableAttribute()>  _
    Partial Public Class GetAvailablePaperMethods_Response
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Same shape as the enveloping-method response, with the array typed as PaperMethod
        ''' instead.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ResultField As braraVio.Web.CCAPI.Result
        
        ''' <summary>
        ''' Each entry is a PaperMethod, one of BaseMethod's known types with no members of its own,
        ''' so it exposes just Code and Description.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private MethodsField() As braraVio.Web.CCAPI.PaperMethod
        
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
        Public Property Result() As braraVio.Web.CCAPI.Result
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
        Public Property Methods() As braraVio.Web.CCAPI.PaperMethod()
            Get
                Return Me.MethodsField
            End Get
            Set
                ' The reference rule of the other method lists applies: in-place edits to the
                ' array raise nothing, and assigning Nothing over a stored array raises "Methods"
                ' and drops the element on output.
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
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GetAvailableConvertMethods_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
     System.SerializableAttribute()>  _
    Partial Public Class GetAvailableConvertMethods_Response
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Counterpart for convert methods, matching the paper and enveloping responses in
        ''' structure apart from the element type and contract name.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ResultField As braraVio.Web.CCAPI.Result
        
        ''' <summary>
        ''' Elements are ConvertMethod instances, so an entry of another BaseMethod subclass cannot
        ''' be stored in this array.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private MethodsField() As braraVio.Web.CCAPI.ConvertMethod
        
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
        Public Property Result() As braraVio.Web.CCAPI.Result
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
        Public Property Methods() As braraVio.Web.CCAPI.ConvertMethod()
            Get
                Return Me.MethodsField
            End Get
            Set
                ' A new array instance always notifies, even when it holds the same elements in
                ' the same order as the stored one.
                If (Object.ReferenceEquals(Me.MethodsField, value) <> true) Then
                    Me.MethodsField = value
                    Me.RaisePropertyChanged("Methods")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Notification is per instance: handlers attached to one response never see changes made
        ''' on another response of the same type.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
End Namespace
