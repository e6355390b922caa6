' Defines the XML data contracts a client uses to exchange messages with a remote service. The
' contracts are a Credential for sign-in, a BaseResponse carrying a Result error record, a set of
' per-operation responses derived from it, and the CountryCode, Preset and ArrayOfString payload
' types. DataContractSerializer maps each class to elements in one shared XML namespace. The
' KnownType list on BaseResponse lets a member typed as BaseResponse be read back as any listed
' subclass. Every class except ArrayOfString implements IExtensibleDataObject, directly or through
' BaseResponse, so unrecognised elements survive a read-write round trip. They also implement
' INotifyPropertyChanged, so setters raise change events through a protected RaisePropertyChanged
' only when the stored value differs.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

Namespace braraVio.Web.CCAPI
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Credential", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Partial Public Class Credential
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Holds elements the data contract serializer read but could not map to a member.
        ''' NonSerialized keeps it out of formatter-based serialization of this Serializable type,
        ''' so that path drops such elements.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets formatter-based deserialization accept a stream that lacks this
        ''' field, leaving it Nothing instead of failing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private UsernameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PasswordField As String
        
        ''' <summary>
        ''' On read, DataContractSerializer stores unknown elements here, and on write it emits them
        ''' again, so a Credential carrying members from a newer contract can be sent back without
        ''' losing them. Unlike the other setters, this one does no change check and raises no
        ''' event.
        ''' </summary>
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' EmitDefaultValue false means a Nothing user name is left out of the XML entirely rather
        ''' than written as a nil element. With no Order it belongs to the unordered group, which is
        ''' written before any ordered member, so it precedes Password.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Username() As String
            Get
                Return Me.UsernameField
            End Get
            Set
                ' ReferenceEquals compares string instances, not text. Assigning a second String
                ' object holding the same characters counts as a change and still raises
                ' PropertyChanged, while assigning the very same instance again does nothing.
                If (Object.ReferenceEquals(Me.UsernameField, value) <> true) Then
                    Me.UsernameField = value
                    ' The name passed must match the property name exactly, because listeners
                    ' compare it as text; renaming the property without updating this literal
                    ' leaves bindings stale.
                    Me.RaisePropertyChanged("Username")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Order 1 places Password after Username in the element sequence; changing it changes the
        ''' XML shape the contract describes.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property Password() As String
            Get
                Return Me.PasswordField
            End Get
            Set
                ' Same reference-based test as Username; assigning Nothing while the field already
                ' holds Nothing raises no event.
                If (Object.ReferenceEquals(Me.PasswordField, value) <> true) Then
                    Me.PasswordField = value
                    Me.RaisePropertyChanged("Password")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Visual Basic backs this event with a hidden PropertyChangedEvent field, which
        ''' RaisePropertyChanged reads directly.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Called by each setter after the field has been updated, so handlers that read the
        ''' property see the new value.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Copying the delegate to a local first means a handler removed by another thread
            ' between the null test and the call cannot turn the call into a null dereference.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            ' With no subscribers the method returns without allocating event arguments.
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="BaseResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/"),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(UpdatePreset_Response)),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(ApproveJob_Response)),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(GetAllowedSmsCountriesAndCodes_Response)),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(GetAllowedFaxCountries_Response)),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(GetConsolidatedConsignments_Response)),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(GetPresets_Response)),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(CancelScheduledJob_Response)),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(GetPresetById_Response)),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(AddPreset_Response)),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(IsJobProcessing_Response)),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(DeleteJob_Response)),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(CountProcessedJob_Response)),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(DeletePreset_Response)),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(CancelJob_Response)),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(EnableConsolidatedConsignment_Response)),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(DisableConsolidatedConsignment_Response)),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(GetInvoices_Response)),  _
     System.Runtime.Serialization.KnownTypeAttribute(GetType(GetInvoice_Response))>  _
    Partial Public Class BaseResponse
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Same role as in Credential. The derived response types inherit this field, so unknown
        ''' elements on any response end up here.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Every response type inherits this single Result. Responses that add no member of their
        ''' own, such as ApproveJob_Response, report their outcome only through it.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ResultField As Result
        
        ''' <summary>
        ''' Implements IExtensibleDataObject once for the whole response hierarchy; none of the
        ''' subclasses redeclares it.
        ''' </summary>
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' A missing Result element deserializes to Nothing, and a Nothing Result is omitted on
        ''' write, so callers must check it before reading ErrorNumber or the other error members.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Result() As Result
            Get
                Return Me.ResultField
            End Get
            Set
                ' Reference test: assigning the same Result object after editing its fields raises
                ' no Result notification here; only Result's own events report those edits.
                If (Object.ReferenceEquals(Me.ResultField, value) <> true) Then
                    Me.ResultField = value
                    Me.RaisePropertyChanged("Result")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' A Visual Basic event can be raised only by its declaring class, so the derived responses
        ''' cannot raise this directly and go through RaisePropertyChanged instead.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Protected so the setters of each derived response can raise change events on this
        ''' inherited event.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' The local copy guards against a handler being removed between the null test and the
            ' call.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Result", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Partial Public Class Result
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Keeps unknown elements of the error record for round-tripping.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' ErrorCode and ErrorMessage are reference fields marked OptionalField; ErrorNumber is
        ''' not, so formatter-based deserialization expects it to be in the stream.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ErrorCodeField As String
        
        ''' <summary>
        ''' Value-type field without OptionalField; as an Integer it starts at 0 when a Result is
        ''' created in code.
        ''' </summary>
        Private ErrorNumberField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ErrorMessageField As String
        
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Omitted from the XML when Nothing. ErrorCode and ErrorNumber have no Order, so they are
        ''' written first in alphabetical order, ErrorCode then ErrorNumber, followed by
        ''' ErrorMessage at Order 2.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property ErrorCode() As String
            Get
                Return Me.ErrorCodeField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ErrorCodeField, value) <> true) Then
                    Me.ErrorCodeField = value
                    Me.RaisePropertyChanged("ErrorCode")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' IsRequired true makes deserialization throw a SerializationException if the element is
        ''' absent. The number is always written, including 0, because EmitDefaultValue is left at
        ''' its default here.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property ErrorNumber() As Integer
            Get
                Return Me.ErrorNumberField
            End Get
            Set
                ' Integers are compared by value: with 5 stored, setting 5 raises nothing, while
                ' setting 7 stores 7 and raises ErrorNumber.
                If (Me.ErrorNumberField.Equals(value) <> true) Then
                    Me.ErrorNumberField = value
                    Me.RaisePropertyChanged("ErrorNumber")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Order 2 puts the message after both unordered members. No member uses Order 1, and that
        ''' gap has no effect on the sequence.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Property ErrorMessage() As String
            Get
                Return Me.ErrorMessageField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ErrorMessageField, value) <> true) Then
                    Me.ErrorMessageField = value
                    Me.RaisePropertyChanged("ErrorMessage")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Same local-copy guard as the other RaisePropertyChanged methods.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GetConsolidatedConsignments_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Partial Public Class GetConsolidatedConsignments_Response
        Inherits BaseResponse
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GetAllowedFaxCountries_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Partial Public Class GetAllowedFaxCountries_Response
        Inherits BaseResponse
        
        ''' <summary>
        ''' ArrayOfString is a List(Of String) with a collection contract whose ItemName is string,
        ''' so the countries are written as child elements named string inside a Countries element.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CountriesField As ArrayOfString
        
        ''' <summary>
        ''' A Nothing list is omitted. An empty list is not a default value, so it is still written,
        ''' as an empty Countries element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Countries() As ArrayOfString
            Get
                Return Me.CountriesField
            End Get
            Set
                ' Only replacing the list instance raises Countries; calling Add or Remove on the
                ' current list changes its contents without any notification.
                If (Object.ReferenceEquals(Me.CountriesField, value) <> true) Then
                    Me.CountriesField = value
                    Me.RaisePropertyChanged("Countries")
                End If
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GetAllowedSmsCountriesAndCodes_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Partial Public Class GetAllowedSmsCountriesAndCodes_Response
        Inherits BaseResponse
        
        ''' <summary>
        ''' An array of CountryCode entries, each pairing a country string with its own list of code
        ''' strings.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CountriesField() As CountryCode
        
        ''' <summary>
        ''' Arrays are compared by reference. Setting the array already stored, even after editing
        ''' its elements, raises nothing, while a fresh array with identical contents raises
        ''' Countries.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Countries() As CountryCode()
            Get
                Return Me.CountriesField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CountriesField, value) <> true) Then
                    Me.CountriesField = value
                    Me.RaisePropertyChanged("Countries")
                End If
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="ApproveJob_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Partial Public Class ApproveJob_Response
        Inherits BaseResponse
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="CancelJob_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Partial Public Class CancelJob_Response
        Inherits BaseResponse
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="CancelScheduledJob_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Partial Public Class CancelScheduledJob_Response
        Inherits BaseResponse
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="CountProcessedJob_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Partial Public Class CountProcessedJob_Response
        Inherits BaseResponse
        
        ''' <summary>
        ''' No OptionalField, unlike the reference fields elsewhere; a response created in code
        ''' holds 0 here.
        ''' </summary>
        Private ProcessedJobsField As Integer
        
        ''' <summary>
        ''' Required on the wire: a response without ProcessedJobs fails to deserialize rather than
        ''' reading as 0, so a 0 from a parsed response was actually sent.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property ProcessedJobs() As Integer
            Get
                Return Me.ProcessedJobsField
            End Get
            Set
                ' Value comparison, so setting the count it already holds, say 3 over 3, raises no
                ' event.
                If (Me.ProcessedJobsField.Equals(value) <> true) Then
                    Me.ProcessedJobsField = value
                    Me.RaisePropertyChanged("ProcessedJobs")
                End If
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="DeleteJob_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Partial Public Class DeleteJob_Response
        Inherits BaseResponse
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="IsJobProcessing_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Partial Public Class IsJobProcessing_Response
        Inherits BaseResponse
        
        ''' <summary>
        ''' Defaults to False for a response created in code.
        ''' </summary>
        Private IsProcessingField As Boolean
        
        ''' <summary>
        ''' Required like ProcessedJobs, so False after a successful read means the service sent
        ''' false rather than leaving the element out.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Public Property IsProcessing() As Boolean
            Get
                Return Me.IsProcessingField
            End Get
            Set
                ' Boolean comparison by value: changing False to True raises IsProcessing once,
                ' and setting True again raises nothing.
                If (Me.IsProcessingField.Equals(value) <> true) Then
                    Me.IsProcessingField = value
                    Me.RaisePropertyChanged("IsProcessing")
                End If
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="AddPreset_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Partial Public Class AddPreset_Response
        Inherits BaseResponse
        
        ''' <summary>
        ''' Identifier string carried by the response; it stays Nothing when the element is absent.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PresetIdField As String
        
        ''' <summary>
        ''' EmitDefaultValue false omits only a Nothing id. An empty string is not the default for
        ''' String, so it is still written.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property PresetId() As String
            Get
                Return Me.PresetIdField
            End Get
            Set
                ' Reference comparison, so an equal string held in a different instance still
                ' raises PresetId.
                If (Object.ReferenceEquals(Me.PresetIdField, value) <> true) Then
                    Me.PresetIdField = value
                    Me.RaisePropertyChanged("PresetId")
                End If
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="DeletePreset_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Partial Public Class DeletePreset_Response
        Inherits BaseResponse
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GetPresets_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Partial Public Class GetPresets_Response
        Inherits BaseResponse
        
        ''' <summary>
        ''' Array of Preset objects; Nothing when the response carried no Presets element.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PresetsField() As Preset
        
        ''' <summary>
        ''' Callers should tell Nothing, meaning the element was absent, apart from a zero-length
        ''' array, which is what an empty Presets element deserializes to.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Presets() As Preset()
            Get
                Return Me.PresetsField
            End Get
            Set
                ' Replacing the array raises Presets; editing entries in place does not.
                If (Object.ReferenceEquals(Me.PresetsField, value) <> true) Then
                    Me.PresetsField = value
                    Me.RaisePropertyChanged("Presets")
                End If
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="UpdatePreset_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Partial Public Class UpdatePreset_Response
        Inherits BaseResponse
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GetPresetById_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Partial Public Class GetPresetById_Response
        Inherits BaseResponse
        
        ''' <summary>
        ''' A single Preset, with the same contract as each entry in GetPresets_Response.Presets.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PresetField As Preset
        
        ''' <summary>
        ''' Omitted when Nothing, so callers should check it before reading the preset's members.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Preset() As Preset
            Get
                Return Me.PresetField
            End Get
            Set
                ' Reassigning the same Preset after editing it raises no Preset event here, though
                ' that Preset raises its own events for the edited members.
                If (Object.ReferenceEquals(Me.PresetField, value) <> true) Then
                    Me.PresetField = value
                    Me.RaisePropertyChanged("Preset")
                End If
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GetInvoice_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Partial Public Class GetInvoice_Response
        Inherits BaseResponse
        
        ''' <summary>
        ''' Invoice is a contract type referenced from this namespace; this response holds at most
        ''' one.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private InvoiceField As Invoice
        
        ''' <summary>
        ''' Left out of the XML when Nothing, and read back as Nothing when absent.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Invoice() As Invoice
            Get
                Return Me.InvoiceField
            End Get
            Set
                If (Object.ReferenceEquals(Me.InvoiceField, value) <> true) Then
                    Me.InvoiceField = value
                    Me.RaisePropertyChanged("Invoice")
                End If
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GetInvoices_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Partial Public Class GetInvoices_Response
        Inherits BaseResponse
        
        ''' <summary>
        ''' Array counterpart of GetInvoice_Response.Invoice, using the same Invoice contract for
        ''' each element.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private InvoicesField() As Invoice
        
        ''' <summary>
        ''' Nothing means no Invoices element was received; an empty element yields a zero-length
        ''' array.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Invoices() As Invoice()
            Get
                Return Me.InvoicesField
            End Get
            Set
                ' Reference comparison: only a different array instance raises Invoices.
                If (Object.ReferenceEquals(Me.InvoicesField, value) <> true) Then
                    Me.InvoicesField = value
                    Me.RaisePropertyChanged("Invoices")
                End If
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="DisableConsolidatedConsignment_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Partial Public Class DisableConsolidatedConsignment_Response
        Inherits BaseResponse
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="EnableConsolidatedConsignment_Response", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Partial Public Class EnableConsolidatedConsignment_Response
        Inherits BaseResponse
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.CollectionDataContractAttribute(Name:="ArrayOfString", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", ItemName:="string")>  _
    Partial Public Class ArrayOfString
        Inherits System.Collections.Generic.List(Of String)
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="CountryCode", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Partial Public Class CountryCode
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Keeps unknown elements of each country entry so they survive re-serialization.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Country text exactly as received; nothing here checks or normalises it.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CountryField As String
        
        ''' <summary>
        ''' The codes for this country, held in the same string-list contract used by
        ''' GetAllowedFaxCountries_Response.Countries.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CodesField As ArrayOfString
        
        ''' <summary>
        ''' Filled by DataContractSerializer on read and replayed on write; no change event is
        ''' raised.
        ''' </summary>
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Unordered, so Country is written before Codes, which has Order 1.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Public Property Country() As String
            Get
                Return Me.CountryField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CountryField, value) <> true) Then
                    Me.CountryField = value
                    Me.RaisePropertyChanged("Country")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Nothing omits the element; otherwise each entry is written as a string element in list
        ''' order.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Property Codes() As ArrayOfString
            Get
                Return Me.CodesField
            End Get
            Set
                ' Mutating the current list raises nothing; only a different list instance
                ' triggers Codes.
                If (Object.ReferenceEquals(Me.CodesField, value) <> true) Then
                    Me.CodesField = value
                    Me.RaisePropertyChanged("Codes")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Backed by the hidden PropertyChangedEvent field that RaisePropertyChanged reads.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Each setter of this class calls this after storing the new value.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Preset", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Partial Public Class Preset
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Keeps unknown elements of a preset so they are written back unchanged.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Id, Title and Description are strings that stay Nothing when their elements are missing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IdField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TitleField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DescriptionField As String
        
        ''' <summary>
        ''' IsGlobal is Preset's only value-type field and, like the other required members, carries
        ''' no OptionalField attribute.
        ''' </summary>
        Private IsGlobalField As Boolean
        
        ''' <summary>
        ''' Settings is a contract type referenced from this namespace; its own members are not
        ''' handled here.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private SettingsField As Settings
        
        ''' <summary>
        ''' Same round-trip store as in the other contract classes.
        ''' </summary>
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Id and Title form the unordered group, written alphabetically as Id then Title, ahead of
        ''' Description at Order 2, IsGlobal at Order 3 and Settings at Order 4.
        ''' </summary>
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
        ''' Omitted when Nothing; an equal string in a different instance still counts as a change.
        ''' </summary>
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
        ''' Order 2 puts Description directly after Title, since no member uses Order 1.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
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
        
        ''' <summary>
        ''' Required, so a Preset element missing IsGlobal makes deserialization of the enclosing
        ''' response fail; False is always written, never omitted.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=3)>  _
        Public Property IsGlobal() As Boolean
            Get
                Return Me.IsGlobalField
            End Get
            Set
                ' Value comparison, so only a real change from False to True or back raises
                ' IsGlobal.
                If (Me.IsGlobalField.Equals(value) <> true) Then
                    Me.IsGlobalField = value
                    Me.RaisePropertyChanged("IsGlobal")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Last element of a Preset, written after IsGlobal and omitted entirely when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public Property Settings() As Settings
            Get
                Return Me.SettingsField
            End Get
            Set
                ' Reference comparison: editing the current Settings object in place raises no
                ' Settings event here.
                If (Object.ReferenceEquals(Me.SettingsField, value) <> true) Then
                    Me.SettingsField = value
                    Me.RaisePropertyChanged("Settings")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Raised only from RaisePropertyChanged below.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Shares the pattern of the other contract classes: read the backing delegate once, then
        ''' invoke it only if it is set.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
End Namespace
