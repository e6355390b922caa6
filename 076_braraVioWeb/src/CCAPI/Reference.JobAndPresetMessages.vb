' Defines the SOAP message shapes that a WCF client exchanges with a remote job and preset
' service. Message-contract wrapper classes name the outer body element of each operation.
' Data-contract body classes carry the fields inside that element. An outgoing request is a
' wrapper whose single Body member holds a body object: a Credential at Order 0, then any
' operation argument. A reply is a wrapper whose Body holds one typed Response object. None of
' these types contains logic, so field names, Order values and the shared XML namespace alone
' decide the wire format.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace braraVio.Web.CCAPI

    ''' <summary>
    ''' Data-contract body of the reply listing the available job status methods. Its only member is
    ''' the typed response, which DataContractSerializer writes into the same XML namespace as every
    ''' other contract here. DebuggerStepThrough makes the debugger step over its constructors, and
    ''' EditorBrowsable Advanced can hide the type from IntelliSense.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class GetAvailableJobStatusMethodsResponseBody
        Inherits Object

        ''' <summary>
        ''' EmitDefaultValue:=false drops the element entirely when Response is Nothing, so an
        ''' absent element and a null value look the same to a reader. Order:=0 makes it the first
        ''' and only child.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Response As GetAvailableJobStatusMethods_Response

        ''' <summary>
        ''' Leaves Response as Nothing. A body built this way serializes with no child element
        ''' because of EmitDefaultValue:=false.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Stores the given response as is, with no validation. Passing Nothing ends in the same
        ''' state as the parameterless constructor.
        ''' </summary>
        Public Sub New(ByVal Response As GetAvailableJobStatusMethods_Response)
            MyBase.New
            Me.Response = Response
        End Sub
    End Class

    ''' <summary>
    ''' Outer message for adding a preset. Because IsWrapped is false, WCF adds no extra wrapper
    ''' element, so the Body member itself becomes the SOAP body child named AddPreset.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class AddPresetRequest
        Inherits Object

        ''' <summary>
        ''' The element name the service sees comes from Name here, not from the field name.
        ''' Renaming the Body field leaves the wire format unchanged, but editing Name, Namespace or
        ''' Order changes the operation element.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Name:="AddPreset", Order:=0)>  _
        Public Body As AddPresetRequestBody

        ''' <summary>
        ''' Body stays Nothing until it is assigned. The overload below sets it in one step.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Wraps an already built body. Credentials and the preset are carried by that body object,
        ''' not by this wrapper.
        ''' </summary>
        Public Sub New(ByVal Body As AddPresetRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Content of the AddPreset element: the caller's credential followed by the preset to add. The
    ''' Order values 0 and 1 fix that sequence in the XML, whatever order the fields are declared
    ''' in.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class AddPresetRequestBody
        Inherits Object

        ''' <summary>
        ''' Every request body in this file puts Authentication at Order 0. If it is Nothing, the
        ''' element is left out rather than sent as an empty element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Authentication As Credential

        ''' <summary>
        ''' No Name is given, so the XML element is named after the field. Renaming this field
        ''' renames the element the service receives.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Preset As Preset

        ''' <summary>
        ''' Both fields start as Nothing. Unless they are assigned, they are omitted from the
        ''' serialized body.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Assigns the two parts in contract order. Neither argument is checked.
        ''' </summary>
        Public Sub New(ByVal Authentication As Credential, ByVal Preset As Preset)
            MyBase.New
            Me.Authentication = Authentication
            Me.Preset = Preset
        End Sub
    End Class

    ''' <summary>
    ''' Reply wrapper for adding a preset. Like the request, it is unwrapped, so the
    ''' AddPresetResponse element in the SOAP body is read directly into Body.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class AddPresetResponse
        Inherits Object

        ''' <summary>
        ''' Deserialization looks for an element with this Name and Namespace to fill Body. It
        ''' differs from the request's Name only by the Response suffix.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Name:="AddPresetResponse", Order:=0)>  _
        Public Body As AddPresetResponseBody

        ''' <summary>
        ''' Used when the reply is materialized. Body is then filled from the message.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Lets code build a reply object directly, for example in a test, without going through
        ''' serialization.
        ''' </summary>
        Public Sub New(ByVal Body As AddPresetResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Outgoing message for approving a job, with its body sent unwrapped as an element named
    ''' ApproveJob.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class ApproveJobRequest
        Inherits Object

        ''' <summary>
        ''' Name:="ApproveJob" is the element name on the wire. Keep it in step with the service's
        ''' operation if the contract is regenerated by hand.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Name:="ApproveJob", Order:=0)>  _
        Public Body As ApproveJobRequestBody

        ''' <summary>
        ''' Body remains Nothing until it is set.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Stores the supplied body unchanged.
        ''' </summary>
        Public Sub New(ByVal Body As ApproveJobRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Identifies the job to approve by a string id alongside the credential. The id format is not
    ''' checked here.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class ApproveJobRequestBody
        Inherits Object

        ''' <summary>
        ''' Credential sent first (Order:=0). If it is Nothing, the element disappears from the
        ''' message.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Authentication As Credential

        ''' <summary>
        ''' The lower-case field name is the element name on the wire (jobId). CancelJobRequestBody
        ''' uses JobId instead, so the two casings are not interchangeable when renaming fields.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public jobId As String

        ''' <summary>
        ''' Both jobId and Authentication start as Nothing and are omitted if never set. An empty
        ''' string is still emitted, because only Nothing is the default.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Assigns credential and id in the same order as their Order values.
        ''' </summary>
        Public Sub New(ByVal Authentication As Credential, ByVal jobId As String)
            MyBase.New
            Me.Authentication = Authentication
            Me.jobId = jobId
        End Sub
    End Class

    ''' <summary>
    ''' Reply wrapper for job approval. The unwrapped ApproveJobResponse element becomes Body.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class ApproveJobResponse
        Inherits Object

        ''' <summary>
        ''' Element name and namespace used to match the incoming approval reply.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Name:="ApproveJobResponse", Order:=0)>  _
        Public Body As ApproveJobResponseBody

        ''' <summary>
        ''' Body is filled by deserialization when this constructor is used.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Direct construction around an existing reply body.
        ''' </summary>
        Public Sub New(ByVal Body As ApproveJobResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Carries the single ApproveJob_Response result of an approval call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class ApproveJobResponseBody
        Inherits Object

        ''' <summary>
        ''' Omitted from XML when Nothing, and read back as Nothing when the element is missing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Response As ApproveJob_Response

        ''' <summary>
        ''' Leaves Response unset.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Stores the response without inspecting it.
        ''' </summary>
        Public Sub New(ByVal Response As ApproveJob_Response)
            MyBase.New
            Me.Response = Response
        End Sub
    End Class

    ''' <summary>
    ''' Outgoing message for cancelling a job, serialized as a bare CancelJob element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class CancelJobRequest
        Inherits Object

        ''' <summary>
        ''' The Name value, not the class name, is what appears in the SOAP body.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Name:="CancelJob", Order:=0)>  _
        Public Body As CancelJobRequestBody

        ''' <summary>
        ''' Body stays Nothing until assigned.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Wraps a prepared cancel body.
        ''' </summary>
        Public Sub New(ByVal Body As CancelJobRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Credential plus the id of the job to cancel. The id field name is capitalized here, unlike
    ''' the other job-id bodies.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class CancelJobRequestBody
        Inherits Object

        ''' <summary>
        ''' Order:=0 keeps the credential ahead of the id in the XML.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Authentication As Credential

        ''' <summary>
        ''' Serialized as a JobId element, capital J, because the field name is used verbatim.
        ''' Changing it to jobId would change the XML the service receives.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public JobId As String

        ''' <summary>
        ''' No fields set, so the serialized body is empty until they are assigned.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Fills credential and id in one call.
        ''' </summary>
        Public Sub New(ByVal Authentication As Credential, ByVal JobId As String)
            MyBase.New
            Me.Authentication = Authentication
            Me.JobId = JobId
        End Sub
    End Class

    ''' <summary>
    ''' Reply wrapper for job cancellation, read unwrapped from the CancelJobResponse element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class CancelJobResponse
        Inherits Object

        ''' <summary>
        ''' Matches the reply element by this Name and the shared namespace.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Name:="CancelJobResponse", Order:=0)>  _
        Public Body As CancelJobResponseBody

        ''' <summary>
        ''' Body is populated during deserialization.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Wraps an existing cancellation reply body.
        ''' </summary>
        Public Sub New(ByVal Body As CancelJobResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Holds the CancelJob_Response returned for a cancellation.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class CancelJobResponseBody
        Inherits Object

        ''' <summary>
        ''' Left out of the XML when Nothing, because EmitDefaultValue is false.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Response As CancelJob_Response

        ''' <summary>
        ''' Response stays Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Stores the given result.
        ''' </summary>
        Public Sub New(ByVal Response As CancelJob_Response)
            MyBase.New
            Me.Response = Response
        End Sub
    End Class

    ''' <summary>
    ''' Same layout as the approve and delete bodies, a credential then jobId, but it is a separate
    ''' type. Editing it does not affect those operations.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class CancelScheduledJobRequestBody
        Inherits Object

        ''' <summary>
        ''' Credential at Order 0, dropped from the XML when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Authentication As Credential

        ''' <summary>
        ''' Lower-case jobId element, matching the approve, count, delete and is-processing bodies.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public jobId As String

        ''' <summary>
        ''' Starts with both fields Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Assigns credential and id as given.
        ''' </summary>
        Public Sub New(ByVal Authentication As Credential, ByVal jobId As String)
            MyBase.New
            Me.Authentication = Authentication
            Me.jobId = jobId
        End Sub
    End Class

    ''' <summary>
    ''' Reply wrapper for cancelling a scheduled job, unwrapped into Body.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class CancelScheduledJobResponse
        Inherits Object

        ''' <summary>
        ''' The CancelScheduledJobResponse element name and namespace identify this reply.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Name:="CancelScheduledJobResponse", Order:=0)>  _
        Public Body As CancelScheduledJobResponseBody

        ''' <summary>
        ''' Body is filled when the message is read.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Direct construction around a reply body.
        ''' </summary>
        Public Sub New(ByVal Body As CancelScheduledJobResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Carries the CancelScheduledJob_Response result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class CancelScheduledJobResponseBody
        Inherits Object

        ''' <summary>
        ''' Omitted from the XML when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Response As CancelScheduledJob_Response

        ''' <summary>
        ''' Response unset.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Stores the result unchanged.
        ''' </summary>
        Public Sub New(ByVal Response As CancelScheduledJob_Response)
            MyBase.New
            Me.Response = Response
        End Sub
    End Class

    ''' <summary>
    ''' Outgoing message that asks whether a recipient can receive a delivery, sent as a bare
    ''' CheckRecipientForDelivery element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class CheckRecipientForDeliveryRequest
        Inherits Object

        ''' <summary>
        ''' This Name sets the outer element; the Recipient payload sits inside the body object.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Name:="CheckRecipientForDelivery", Order:=0)>  _
        Public Body As CheckRecipientForDeliveryRequestBody

        ''' <summary>
        ''' Body is Nothing until assigned.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Wraps a prepared recipient-check body.
        ''' </summary>
        Public Sub New(ByVal Body As CheckRecipientForDeliveryRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Unlike the job bodies, this one sends a whole Recipient object instead of an id string.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class CheckRecipientForDeliveryRequestBody
        Inherits Object

        ''' <summary>
        ''' Credential first, and left out of the XML when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Authentication As Credential

        ''' <summary>
        ''' At Order 1, so it follows Authentication in the XML. If it is Nothing, the element is
        ''' absent and only the credential is sent.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Recipient As Recipient

        ''' <summary>
        ''' Both members start as Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Sets credential and recipient in contract order.
        ''' </summary>
        Public Sub New(ByVal Authentication As Credential, ByVal Recipient As Recipient)
            MyBase.New
            Me.Authentication = Authentication
            Me.Recipient = Recipient
        End Sub
    End Class

    ''' <summary>
    ''' Reply wrapper for the recipient check, read from the unwrapped
    ''' CheckRecipientForDeliveryResponse element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class CheckRecipientForDeliveryResponse
        Inherits Object

        ''' <summary>
        ''' Identifies the reply element by name and namespace.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Name:="CheckRecipientForDeliveryResponse", Order:=0)>  _
        Public Body As CheckRecipientForDeliveryResponseBody

        ''' <summary>
        ''' Body is populated on deserialization.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Wraps an existing recipient-check reply body.
        ''' </summary>
        Public Sub New(ByVal Body As CheckRecipientForDeliveryResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Holds the CheckRecipientForDelivery_Response for the checked recipient.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class CheckRecipientForDeliveryResponseBody
        Inherits Object

        ''' <summary>
        ''' Dropped from the XML when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Response As CheckRecipientForDelivery_Response

        ''' <summary>
        ''' Response stays unset.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Stores the supplied result.
        ''' </summary>
        Public Sub New(ByVal Response As CheckRecipientForDelivery_Response)
            MyBase.New
            Me.Response = Response
        End Sub
    End Class

    ''' <summary>
    ''' Outgoing message that queries processed counts for one job, sent as a bare CountProcessedJob
    ''' element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class CountProcessedJobRequest
        Inherits Object

        ''' <summary>
        ''' The CountProcessedJob element name comes from this attribute.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Name:="CountProcessedJob", Order:=0)>  _
        Public Body As CountProcessedJobRequestBody

        ''' <summary>
        ''' Body left Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Wraps a prepared count body.
        ''' </summary>
        Public Sub New(ByVal Body As CountProcessedJobRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Credential and the jobId whose processed count is requested.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class CountProcessedJobRequestBody
        Inherits Object

        ''' <summary>
        ''' Order 0, omitted when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Authentication As Credential

        ''' <summary>
        ''' Lower-case jobId element name taken from the field.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public jobId As String

        ''' <summary>
        ''' Both fields Nothing until set.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Assigns credential and id.
        ''' </summary>
        Public Sub New(ByVal Authentication As Credential, ByVal jobId As String)
            MyBase.New
            Me.Authentication = Authentication
            Me.jobId = jobId
        End Sub
    End Class

    ''' <summary>
    ''' Reply wrapper for the processed-count query, unwrapped into Body.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class CountProcessedJobResponse
        Inherits Object

        ''' <summary>
        ''' Name of the reply element that fills Body.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Name:="CountProcessedJobResponse", Order:=0)>  _
        Public Body As CountProcessedJobResponseBody

        ''' <summary>
        ''' Body filled by deserialization.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Direct construction around a count reply body.
        ''' </summary>
        Public Sub New(ByVal Body As CountProcessedJobResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Carries the CountProcessedJob_Response result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class CountProcessedJobResponseBody
        Inherits Object

        ''' <summary>
        ''' Omitted when Nothing, so a missing reply element leaves it Nothing after reading.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Response As CountProcessedJob_Response

        ''' <summary>
        ''' Response unset.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Stores the result.
        ''' </summary>
        Public Sub New(ByVal Response As CountProcessedJob_Response)
            MyBase.New
            Me.Response = Response
        End Sub
    End Class

    ''' <summary>
    ''' Credential plus jobId for a delete call, in the same shape as the other job-id bodies.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class DeleteJobRequestBody
        Inherits Object

        ''' <summary>
        ''' Credential at Order 0, dropped when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Authentication As Credential

        ''' <summary>
        ''' Serialized as jobId, lower case.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public jobId As String

        ''' <summary>
        ''' Starts empty.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Assigns both values without checks.
        ''' </summary>
        Public Sub New(ByVal Authentication As Credential, ByVal jobId As String)
            MyBase.New
            Me.Authentication = Authentication
            Me.jobId = jobId
        End Sub
    End Class

    ''' <summary>
    ''' Holds the DeleteJob_Response result of a delete call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class DeleteJobResponseBody
        Inherits Object

        ''' <summary>
        ''' Left out of the XML when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Response As DeleteJob_Response

        ''' <summary>
        ''' Response stays Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Stores the given response.
        ''' </summary>
        Public Sub New(ByVal Response As DeleteJob_Response)
            MyBase.New
            Me.Response = Response
        End Sub
    End Class

    ''' <summary>
    ''' Outgoing message that lists jobs waiting for approval, sent as a bare GetJobsToApprove
    ''' element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetJobsToApproveRequest
        Inherits Object

        ''' <summary>
        ''' Sets the outer element name for this request.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Name:="GetJobsToApprove", Order:=0)>  _
        Public Body As GetJobsToApproveRequestBody

        ''' <summary>
        ''' Body left unset.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Wraps a prepared listing body.
        ''' </summary>
        Public Sub New(ByVal Body As GetJobsToApproveRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' The only member is the credential; the request carries no filter or job id.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class GetJobsToApproveRequestBody
        Inherits Object

        ''' <summary>
        ''' If this is Nothing, the element is omitted and the GetJobsToApprove element goes out
        ''' with no children.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Authentication As Credential

        ''' <summary>
        ''' Leaves Authentication as Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Stores the credential as given.
        ''' </summary>
        Public Sub New(ByVal Authentication As Credential)
            MyBase.New
            Me.Authentication = Authentication
        End Sub
    End Class

    ''' <summary>
    ''' Reply body for the approval listing. Its payload type is GetJobs_Response, so any change to
    ''' that type also changes how this reply is read.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class GetJobsToApproveResponseBody
        Inherits Object

        ''' <summary>
        ''' Omitted when Nothing, so an empty listing reply leaves Response as Nothing rather than
        ''' an empty object.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Response As GetJobs_Response

        ''' <summary>
        ''' Response unset.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Stores the shared GetJobs_Response value.
        ''' </summary>
        Public Sub New(ByVal Response As GetJobs_Response)
            MyBase.New
            Me.Response = Response
        End Sub
    End Class

    ''' <summary>
    ''' Credential and jobId for asking whether one job is being processed.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class IsJobProcessingRequestBody
        Inherits Object

        ''' <summary>
        ''' Credential first, dropped when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Authentication As Credential

        ''' <summary>
        ''' Lower-case jobId element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public jobId As String

        ''' <summary>
        ''' Both fields start as Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Assigns credential and id in order.
        ''' </summary>
        Public Sub New(ByVal Authentication As Credential, ByVal jobId As String)
            MyBase.New
            Me.Authentication = Authentication
            Me.jobId = jobId
        End Sub
    End Class

    ''' <summary>
    ''' Reply wrapper for the processing-status query, unwrapped into Body.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class IsJobProcessingResponse
        Inherits Object

        ''' <summary>
        ''' The IsJobProcessingResponse element name and namespace identify the reply.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Name:="IsJobProcessingResponse", Order:=0)>  _
        Public Body As IsJobProcessingResponseBody

        ''' <summary>
        ''' Body filled on read.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Direct construction around a status reply body.
        ''' </summary>
        Public Sub New(ByVal Body As IsJobProcessingResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Carries the IsJobProcessing_Response status result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class IsJobProcessingResponseBody
        Inherits Object

        ''' <summary>
        ''' Omitted when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Response As IsJobProcessing_Response

        ''' <summary>
        ''' Response stays unset.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Stores the result.
        ''' </summary>
        Public Sub New(ByVal Response As IsJobProcessing_Response)
            MyBase.New
            Me.Response = Response
        End Sub
    End Class

    ''' <summary>
    ''' Outgoing message for fetching the price list, sent as a bare GetPriceList element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetPriceListRequest
        Inherits Object

        ''' <summary>
        ''' Sets the outer element name for the price list request.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Name:="GetPriceList", Order:=0)>  _
        Public Body As GetPriceListRequestBody

        ''' <summary>
        ''' Body left Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Wraps a prepared price list body.
        ''' </summary>
        Public Sub New(ByVal Body As GetPriceListRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Credential only; no selection arguments are sent with the price list request.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class GetPriceListRequestBody
        Inherits Object

        ''' <summary>
        ''' With Authentication Nothing, the request body carries no child elements at all.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Authentication As Credential

        ''' <summary>
        ''' Starts with no credential.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Stores the credential.
        ''' </summary>
        Public Sub New(ByVal Authentication As Credential)
            MyBase.New
            Me.Authentication = Authentication
        End Sub
    End Class

    ''' <summary>
    ''' Holds the GetPriceList_Response returned for the price list request.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class GetPriceListResponseBody
        Inherits Object

        ''' <summary>
        ''' Left out of the XML when Nothing, because EmitDefaultValue is false.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Response As GetPriceList_Response

        ''' <summary>
        ''' Response stays Nothing until deserialization or assignment.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Stores the supplied price list response unchanged.
        ''' </summary>
        Public Sub New(ByVal Response As GetPriceList_Response)
            MyBase.New
            Me.Response = Response
        End Sub
    End Class
End Namespace
