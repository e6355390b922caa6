' Defines the SOAP messages a WCF client exchanges with a remote document service for page
' previews, recipient lookup and price calculation. Each operation has a request contract and a
' reply contract, and each of those holds a single Body member that is a data contract with the
' real fields. A caller fills a RequestBody and wraps it in its Request. The channel serializes
' that, and the reply is read back into a Response whose Body.Response holds the result object.
' The classes share no state, and Option Strict Off lets this file use implicit narrowing
' conversions and late binding.
Option Strict Off
Option Explicit On

Namespace braraVio.Web.CCAPI
    
    ''' <summary>
    ''' Carries the reply body of the job-id lookup. DebuggerStepThrough makes the debugger step
    ''' over these members, and EditorBrowsable Advanced can hide the class from IntelliSense lists.
    ''' The namespace in the attribute must equal the one on the incoming XML, or the serializer
    ''' treats the element as unknown and leaves Response at Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class GetJobIdFromClientTransactionIdResponseBody
        
        ''' <summary>
        ''' EmitDefaultValue false drops a Nothing value from the XML instead of writing a nil
        ''' element. On reading, an absent element simply leaves this field Nothing, so code that
        ''' uses the reply meets Nothing here whenever the element is missing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Response As GetJobIdFromClientTransactionId_Response
        
        ''' <summary>
        ''' Leaves Response at Nothing, for code that fills the public field after construction.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Stores the given reference itself without copying, so later changes to that object show
        ''' through this body.
        ''' </summary>
        Public Sub New(ByVal Response As GetJobIdFromClientTransactionId_Response)
            MyBase.New
            Me.Response = Response
        End Sub
    End Class
    
    ''' <summary>
    ''' Request contract for the first-page preview. With IsWrapped false no extra wrapper is
    ''' written around Body. The PreviewDocumentFirstPage element named on the body member therefore
    ''' sits directly under the SOAP body and serves as the operation element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class PreviewDocumentFirstPageRequest
        
        ''' <summary>
        ''' Name and Namespace fix the qualified name of the body element, so changing either
        ''' changes the XML sent on the wire. Order 0 makes this the first and only body part.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="PreviewDocumentFirstPage", Namespace:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>  _
        Public Body As PreviewDocumentFirstPageRequestBody
        
        ''' <summary>
        ''' Body starts as Nothing and is the sole carrier of the payload, so it has to be assigned
        ''' before the message is used.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As PreviewDocumentFirstPageRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Holds the payload of the first-page preview. The members are written in Order 0 to 5, so the
    ''' XML sequence is Authentication, PdfFile, Enveloping, grayOut, highlight, width. Field names
    ''' double as element names, lower-case ones included, so renaming a field renames its element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class PreviewDocumentFirstPageRequestBody
        
        ''' <summary>
        ''' Omitted from the XML when Nothing, rather than sent as an empty or nil element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Authentication As Credential
        
        ''' <summary>
        ''' Same omission rule as Authentication. Only the two reference members here can vanish
        ''' from the message.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public PdfFile As File
        
        ''' <summary>
        ''' Has no EmitDefaultValue setting, so as a value type it is always written, even at 0.
        ''' Nothing here checks the integer, so any value goes out as assigned.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public Enveloping As Integer
        
        ''' <summary>
        ''' False is still written explicitly, because Boolean members without EmitDefaultValue
        ''' false are never dropped.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public grayOut As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
        Public highlight As Boolean
        
        ''' <summary>
        ''' Example: a body built with the parameterless constructor and only PdfFile set serializes
        ''' PdfFile, then Enveloping 0, grayOut false, highlight false and width 0, while
        ''' Authentication is left out.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=5)>  _
        Public width As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Assigns the six members in their wire order without validation. A negative width or a
        ''' Nothing file passes straight through to serialization.
        ''' </summary>
        Public Sub New(ByVal Authentication As Credential, ByVal PdfFile As File, ByVal Enveloping As Integer, ByVal grayOut As Boolean, ByVal highlight As Boolean, ByVal width As Integer)
            MyBase.New
            Me.Authentication = Authentication
            Me.PdfFile = PdfFile
            Me.Enveloping = Enveloping
            Me.grayOut = grayOut
            Me.highlight = highlight
            Me.width = width
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply contract for the first-page preview. Because IsWrapped is false, the
    ''' PreviewDocumentFirstPageResponse element is read directly from the SOAP body into Body.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class PreviewDocumentFirstPageResponse
        
        ''' <summary>
        ''' The element name is the operation name plus Response, the pattern every reply contract
        ''' in this file follows.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="PreviewDocumentFirstPageResponse", Namespace:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>  _
        Public Body As PreviewDocumentFirstPageResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As PreviewDocumentFirstPageResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Wraps the single result object, so the preview result is reached as reply.Body.Response.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class PreviewDocumentFirstPageResponseBody
        
        ''' <summary>
        ''' An absent Response element leaves this Nothing, and this class cannot tell an omitted
        ''' result from an empty one.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Response As PreviewDocumentFirstPage_Response
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Response As PreviewDocumentFirstPage_Response)
            MyBase.New
            Me.Response = Response
        End Sub
    End Class
    
    ''' <summary>
    ''' Request contract for the recipient preview. It has the same shape as the first-page request
    ''' and differs only in its body element name and body type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class PreviewDocumentRecipientRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="PreviewDocumentRecipient", Namespace:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>  _
        Public Body As PreviewDocumentRecipientRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As PreviewDocumentRecipientRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Keeps the first three members of the first-page preview body in the same order, but has no
    ''' grayOut, highlight or width options.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class PreviewDocumentRecipientRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Authentication As Credential
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public PdfFile As File
        
        ''' <summary>
        ''' The only member that is always emitted. A body left entirely at defaults serializes to a
        ''' single Enveloping element with value 0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public Enveloping As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Sets all three members positionally. Authentication and PdfFile may be Nothing, and then
        ''' they are simply omitted.
        ''' </summary>
        Public Sub New(ByVal Authentication As Credential, ByVal PdfFile As File, ByVal Enveloping As Integer)
            MyBase.New
            Me.Authentication = Authentication
            Me.PdfFile = PdfFile
            Me.Enveloping = Enveloping
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class PreviewDocumentRecipientResponse
        
        ''' <summary>
        ''' The reply element name follows the operation-plus-Response pattern, which keeps it
        ''' distinct from the request element PreviewDocumentRecipient.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="PreviewDocumentRecipientResponse", Namespace:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>  _
        Public Body As PreviewDocumentRecipientResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As PreviewDocumentRecipientResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class PreviewDocumentRecipientResponseBody
        
        ''' <summary>
        ''' The recipient preview result ends up here after deserialization, or stays Nothing if the
        ''' element was absent.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Response As PreviewDocumentRecipient_Response
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Response As PreviewDocumentRecipient_Response)
            MyBase.New
            Me.Response = Response
        End Sub
    End Class
    
    ''' <summary>
    ''' Sends the same kind of data as the recipient preview but under the body element
    ''' GetDocumentRecipient. Swapping the two request classes therefore sends identical data under
    ''' a different element name.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetDocumentRecipientRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetDocumentRecipient", Namespace:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>  _
        Public Body As GetDocumentRecipientRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As GetDocumentRecipientRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Its field list and order match PreviewDocumentRecipientRequestBody exactly, yet the two are
    ''' separate types. A body built for one cannot be passed to the other request's constructor
    ''' without copying the three fields across.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class GetDocumentRecipientRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Authentication As Credential
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public PdfFile As File
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public Enveloping As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Authentication As Credential, ByVal PdfFile As File, ByVal Enveloping As Integer)
            MyBase.New
            Me.Authentication = Authentication
            Me.PdfFile = PdfFile
            Me.Enveloping = Enveloping
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetDocumentRecipientResponse
        
        ''' <summary>
        ''' Reply element for the recipient lookup, read straight from the SOAP body because
        ''' IsWrapped is false.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetDocumentRecipientResponse", Namespace:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>  _
        Public Body As GetDocumentRecipientResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As GetDocumentRecipientResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class GetDocumentRecipientResponseBody
        
        ''' <summary>
        ''' The lookup result object. It is Nothing when the reply carried no Response element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Response As GetDocumentRecipient_Response
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Response As GetDocumentRecipient_Response)
            MyBase.New
            Me.Response = Response
        End Sub
    End Class
    
    ''' <summary>
    ''' Request contract for the file-based advertising job calculation. Its body sends a document
    ''' and recipient data instead of counts.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class CalculateAdvertisingJobRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="CalculateAdvertisingJob", Namespace:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>  _
        Public Body As CalculateAdvertisingJobRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As CalculateAdvertisingJobRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Here the document member is called File, the same as its type, and it follows Authentication
    ''' at Order 1, ahead of the recipient bytes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class CalculateAdvertisingJobRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Authentication As Credential
        
        ''' <summary>
        ''' Inside the constructor the parameter named File shadows both this field and the type,
        ''' which is why the assignment uses Me.File.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public File As File
        
        ''' <summary>
        ''' DataContractSerializer writes a Byte array as a base64 string. A Nothing array is
        ''' omitted, while an empty array is still written as an empty element, so Nothing and zero
        ''' length are not the same on the wire.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public Recipients() As Byte
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Keeps the caller's Recipients array itself, not a copy. Changing its bytes before the
        ''' message is serialized changes what is sent.
        ''' </summary>
        Public Sub New(ByVal Authentication As Credential, ByVal File As File, ByVal Recipients() As Byte)
            MyBase.New
            Me.Authentication = Authentication
            Me.File = File
            Me.Recipients = Recipients
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class CalculateAdvertisingJobResponse
        
        ''' <summary>
        ''' Reply contract whose CalculateAdvertisingJobResponse element is mapped into Body.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="CalculateAdvertisingJobResponse", Namespace:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>  _
        Public Body As CalculateAdvertisingJobResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As CalculateAdvertisingJobResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class CalculateAdvertisingJobResponseBody
        
        ''' <summary>
        ''' Holds the calculation result of the file-based advertising job.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Response As CalculateAdvertisingJob_Response
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Response As CalculateAdvertisingJob_Response)
            MyBase.New
            Me.Response = Response
        End Sub
    End Class
    
    ''' <summary>
    ''' Input-based variant of the advertising calculation. Its body describes the job with counts
    ''' and flags instead of a file and recipient bytes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class CalculateAdvertisingJobInputRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="CalculateAdvertisingJobInput", Namespace:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>  _
        Public Body As CalculateAdvertisingJobInputRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As CalculateAdvertisingJobInputRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Every member except Authentication is a value type without EmitDefaultValue, so all nine are
    ''' written on each call. A caller who forgets, for example, RecipientsInternational sends 0
    ''' rather than leaving the element out.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class CalculateAdvertisingJobInputRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Authentication As Credential
        
        ''' <summary>
        ''' Not range-checked here, so zero or negative page counts are serialized unchanged.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public Pages As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public Color As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public Duplex As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
        Public Enveloping As Integer
        
        ''' <summary>
        ''' National and international recipients travel as two separate counts. Example: 120
        ''' national and 30 international produce two elements with 120 and 30, and nothing here
        ''' adds them together.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=5)>  _
        Public RecipientsNational As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
        Public RecipientsInternational As Integer
        
        ''' <summary>
        ''' Independent of NotePaperWeight in this class. Both are always sent, whatever the other
        ''' holds.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=7)>  _
        Public HeavyPaper As Boolean
        
        ''' <summary>
        ''' Plain integer with no unit or allowed range defined in this class. It goes out even when
        ''' HeavyPaper is False.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=8)>  _
        Public NotePaperWeight As Integer
        
        ''' <summary>
        ''' The last member in wire order, at Order 9. A new member would need a higher Order to
        ''' keep the existing sequence intact.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=9)>  _
        Public OwnPaper As Boolean
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Parameters follow wire Order 0 to 9 exactly. Swapping two Integer or two Boolean
        ''' arguments still compiles and silently sends those values under the wrong elements.
        ''' </summary>
        Public Sub New(ByVal Authentication As Credential, ByVal Pages As Integer, ByVal Color As Boolean, ByVal Duplex As Boolean, ByVal Enveloping As Integer, ByVal RecipientsNational As Integer, ByVal RecipientsInternational As Integer, ByVal HeavyPaper As Boolean, ByVal NotePaperWeight As Integer, ByVal OwnPaper As Boolean)
            MyBase.New
            Me.Authentication = Authentication
            Me.Pages = Pages
            Me.Color = Color
            Me.Duplex = Duplex
            Me.Enveloping = Enveloping
            Me.RecipientsNational = RecipientsNational
            Me.RecipientsInternational = RecipientsInternational
            Me.HeavyPaper = HeavyPaper
            Me.NotePaperWeight = NotePaperWeight
            Me.OwnPaper = OwnPaper
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class CalculateAdvertisingJobInputResponse
        
        ''' <summary>
        ''' Reply element for the input-based advertising calculation, mapped to Body because
        ''' IsWrapped is false.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="CalculateAdvertisingJobInputResponse", Namespace:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>  _
        Public Body As CalculateAdvertisingJobInputResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As CalculateAdvertisingJobInputResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class CalculateAdvertisingJobInputResponseBody
        
        ''' <summary>
        ''' Result of the input-based advertising calculation. Its type differs from the file-based
        ''' variant's result type.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Response As CalculateAdvertisingJobInput_Response
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Response As CalculateAdvertisingJobInput_Response)
            MyBase.New
            Me.Response = Response
        End Sub
    End Class
    
    ''' <summary>
    ''' Request contract for the file-based price calculation, whose body adds an Options object
    ''' ahead of the document.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class CalculatePriceRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="CalculatePrice", Namespace:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>  _
        Public Body As CalculatePriceRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As CalculatePriceRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Unlike the other request bodies, Options comes before File here, at Order 1 and 2, so the
    ''' element sequence is Authentication, Options, File.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class CalculatePriceRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Authentication As Credential
        
        ''' <summary>
        ''' The field name equals its type name. In the constructor the parameter Options shadows
        ''' both, hence the Me. qualifier on the assignment.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Options As Options
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public File As File
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Stores all three references as given. Any of them may be Nothing, and then it is left
        ''' out of the XML.
        ''' </summary>
        Public Sub New(ByVal Authentication As Credential, ByVal Options As Options, ByVal File As File)
            MyBase.New
            Me.Authentication = Authentication
            Me.Options = Options
            Me.File = File
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class CalculatePriceResponse
        
        ''' <summary>
        ''' Reply element for the price calculation, read directly into Body.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="CalculatePriceResponse", Namespace:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>  _
        Public Body As CalculatePriceResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As CalculatePriceResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class CalculatePriceResponseBody
        
        ''' <summary>
        ''' The price result object, which stays Nothing if the reply had no Response element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Response As CalculatePrice_Response
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Response As CalculatePrice_Response)
            MyBase.New
            Me.Response = Response
        End Sub
    End Class
    
    ''' <summary>
    ''' Request contract for the short price calculation. Its body mixes a raw page with explicit
    ''' job settings.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class CalculatePriceShortRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="CalculatePriceShort", Namespace:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>  _
        Public Body As CalculatePriceShortRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As CalculatePriceShortRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Has thirteen members in Order 0 to 12. The five reference members, Authentication,
    ''' PageWithRecipient and the three strings, are dropped when Nothing, while the eight value
    ''' members are always written.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class CalculatePriceShortRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Authentication As Credential
        
        ''' <summary>
        ''' Raw bytes sent as base64. Pages is supplied separately and is never derived from these
        ''' bytes, so the two can disagree without any check here.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public PageWithRecipient() As Byte
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public Pages As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public Color As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
        Public Duplex As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=5)>  _
        Public Enveloping As Integer
        
        ''' <summary>
        ''' Passed through as an unchecked integer and always emitted, 0 included.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
        Public Transport As Integer
        
        ''' <summary>
        ''' A count sent independently of TackAttachments. Zero attachments with TackAttachments
        ''' True is not rejected here.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=7)>  _
        Public Attachments As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=8)>  _
        Public TackAttachments As Boolean
        
        ''' <summary>
        ''' Each of the three strings is omitted when Nothing. An SMS recipient without SmsMessage,
        ''' or the reverse, passes through unchecked.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=9)>  _
        Public SmsRecipient As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=10)>  _
        Public FaxRecipient As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=11)>  _
        Public SmsMessage As String
        
        ''' <summary>
        ''' The last element in the sequence. It is always written, even when left at 0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=12)>  _
        Public PaymentForm As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Takes thirteen positional parameters. Enveloping, Transport, Attachments and PaymentForm
        ''' are all Integer, and the three strings are adjacent, so misplaced arguments compile and
        ''' land in the wrong elements.
        ''' </summary>
        Public Sub New(ByVal Authentication As Credential, ByVal PageWithRecipient() As Byte, ByVal Pages As Integer, ByVal Color As Boolean, ByVal Duplex As Boolean, ByVal Enveloping As Integer, ByVal Transport As Integer, ByVal Attachments As Integer, ByVal TackAttachments As Boolean, ByVal SmsRecipient As String, ByVal FaxRecipient As String, ByVal SmsMessage As String, ByVal PaymentForm As Integer)
            MyBase.New
            Me.Authentication = Authentication
            Me.PageWithRecipient = PageWithRecipient
            Me.Pages = Pages
            Me.Color = Color
            Me.Duplex = Duplex
            Me.Enveloping = Enveloping
            Me.Transport = Transport
            Me.Attachments = Attachments
            Me.TackAttachments = TackAttachments
            Me.SmsRecipient = SmsRecipient
            Me.FaxRecipient = FaxRecipient
            Me.SmsMessage = SmsMessage
            Me.PaymentForm = PaymentForm
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class CalculatePriceShortResponse
        
        ''' <summary>
        ''' Reply element for the short price calculation, mapped into Body.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="CalculatePriceShortResponse", Namespace:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>  _
        Public Body As CalculatePriceShortResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As CalculatePriceShortResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' The result type is CalculatePriceInput_Response rather than a type named after this
    ''' operation. The short and input price calls therefore deliver results of the same type, and
    ''' shared handling code can read both.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class CalculatePriceShortResponseBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Response As CalculatePriceInput_Response
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Response As CalculatePriceInput_Response)
            MyBase.New
            Me.Response = Response
        End Sub
    End Class
    
    ''' <summary>
    ''' Request contract for the input-only price calculation, which describes the job purely with
    ''' settings and no page data.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class CalculatePriceInputRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="CalculatePriceInput", Namespace:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>  _
        Public Body As CalculatePriceInputRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As CalculatePriceInputRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Compared with the short form, this body drops the page bytes, Attachments and
    ''' TackAttachments and adds Postage at Order 5, which moves Transport to Order 6. Because Order
    ''' sets the element sequence, the two bodies are not interchangeable even where names match.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="https://api.confidence-center.de/hybrid/1.0.1/")>  _
    Public Class CalculatePriceInputRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public Authentication As Credential
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public Pages As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public Color As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public Duplex As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
        Public Enveloping As Integer
        
        ''' <summary>
        ''' Unchecked integer, always written. Its position between Enveloping and Transport is
        ''' fixed by Order 5.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=5)>  _
        Public Postage As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
        Public Transport As Integer
        
        ''' <summary>
        ''' The three strings here follow the same omit-when-Nothing rule as in the short form, and
        ''' they sit at Order 7 to 9.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public SmsRecipient As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=8)>  _
        Public FaxRecipient As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=9)>  _
        Public SmsMessage As String
        
        ''' <summary>
        ''' A value member at the end of the sequence, always emitted.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=10)>  _
        Public PaymentForm As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Parameters run in wire order. Example: New(cred, 3, True, False, 1, 2, 0, Nothing,
        ''' Nothing, Nothing, 0) sends Pages 3, Color true, Duplex false, Enveloping 1, Postage 2,
        ''' Transport 0 and PaymentForm 0, and omits all three strings.
        ''' </summary>
        Public Sub New(ByVal Authentication As Credential, ByVal Pages As Integer, ByVal Color As Boolean, ByVal Duplex As Boolean, ByVal Enveloping As Integer, ByVal Postage As Integer, ByVal Transport As Integer, ByVal SmsRecipient As String, ByVal FaxRecipient As String, ByVal SmsMessage As String, ByVal PaymentForm As Integer)
            MyBase.New
            Me.Authentication = Authentication
            Me.Pages = Pages
            Me.Color = Color
            Me.Duplex = Duplex
            Me.Enveloping = Enveloping
            Me.Postage = Postage
            Me.Transport = Transport
            Me.SmsRecipient = SmsRecipient
            Me.FaxRecipient = FaxRecipient
            Me.SmsMessage = SmsMessage
            Me.PaymentForm = PaymentForm
        End Sub
    End Class
    
End Namespace
