Namespace braraVio.Web.CCAPI
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class BriefManagerSoapClient
        Inherits System.ServiceModel.ClientBase(Of braraVio.Web.CCAPI.BriefManagerSoap)
        Implements braraVio.Web.CCAPI.BriefManagerSoap
        
        ''' <summary>
        ''' Reads the endpoint for this contract from the application configuration. Exactly one
        ''' client endpoint for the contract must be configured. None, or more than one, makes the
        ''' constructor throw InvalidOperationException. Use the named overload when the file lists
        ''' several.
        ''' </summary>
        Public Sub New()
            ' Construction opens no connection. The channel opens on the first operation call or
            ' on an explicit Open, and Close or Abort ends it. Dispose calls Close, and Close
            ' throws on a faulted client, so end a faulted instance with Abort instead.
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' endpointConfigurationName must equal the name attribute of a client endpoint configured
        ''' for this contract. An unknown name throws InvalidOperationException.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            ' Instances built with the same name are independent. Each gets its own channel, so
            ' one instance faulting leaves the others usable.
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' The binding and behaviors come from the named configuration entry, and remoteAddress
        ''' replaces only its address. The string becomes an EndpointAddress, so it must be an
        ''' absolute URI. Anything else throws UriFormatException before any connection is tried.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            ' Only the address differs from the configured entry. Servers that share one binding
            ' can therefore share one configuration entry instead of needing one each.
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Same as the string overload, but the caller supplies the EndpointAddress, which can also
        ''' carry an identity or address headers.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            ' EndpointAddress is immutable, so one instance can be built once and handed to many
            ' clients.
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Needs no configuration at all. The binding must agree with the service's security mode,
        ''' encoding and message version. A mismatch shows up on the first call, not here.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            ' The binding's quotas, timeouts and security settings are read when the channel stack
            ' is built at the first call. Set them before that call; changing the binding
            ' afterwards does not reach a channel that is already open.
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' EditorBrowsable Advanced hides this wrapper-level member from IntelliSense under default
        ''' editor settings, which leaves the plain overload as the visible choice. Every
        ''' wrapper-level member in this class carries the same attribute. Each one passes the
        ''' wrapper it receives to Channel unchanged and fills in nothing, so a caller who builds a
        ''' wrapper by hand must set Body and Authentication itself.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EnableConsolidatedConsignment(ByVal request As braraVio.Web.CCAPI.EnableConsolidatedConsignmentRequest) As braraVio.Web.CCAPI.EnableConsolidatedConsignmentResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.EnableConsolidatedConsignment
            ' The first call on a new client opens the channel. From then on the binding, the
            ' address and the ClientCredentials of this instance are read-only, so set them before
            ' the first call. Once the channel has faulted, every later call through Channel
            ' throws CommunicationObjectFaultedException, and the client has to be replaced.
            Return MyBase.Channel.EnableConsolidatedConsignment(request)
        End Function
        
        ''' <summary>
        ''' Plain overload. It fills a new request and body on every call, so no request object is
        ''' shared between calls, and it hands back only Body.Response.
        ''' </summary>
        Public Function EnableConsolidatedConsignment(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal ConsolidatedConsignmentId As String) As braraVio.Web.CCAPI.EnableConsolidatedConsignment_Response
            ' These steps are the template for every plain overload below: a new wrapper, a new
            ' Body, one Body property per argument, a call through the interface, and a return of
            ' the payload. An operation added by hand should keep the same order.
            Dim inValue As braraVio.Web.CCAPI.EnableConsolidatedConsignmentRequest = New braraVio.Web.CCAPI.EnableConsolidatedConsignmentRequest()
            ' Body is assigned before any argument is stored, because each of the following lines
            ' writes through it. Moving this line further down would make those writes dereference
            ' a Body that was never assigned.
            inValue.Body = New braraVio.Web.CCAPI.EnableConsolidatedConsignmentRequestBody()
            ' The client does not remember the credential between calls, so it is placed in each
            ' request. Nothing is not blocked here and goes into the Body as it is.
            inValue.Body.Authentication = Authentication
            ' The id is not checked. An empty string or Nothing goes into the request unchanged,
            ' and only the service's reply or fault shows whether it was accepted.
            inValue.Body.ConsolidatedConsignmentId = ConsolidatedConsignmentId
            ' Calling through the BriefManagerSoap interface, not through Me, binds to whichever
            ' class member implements EnableConsolidatedConsignment. This line therefore stays
            ' valid whatever that member is called.
            Dim retVal As braraVio.Web.CCAPI.EnableConsolidatedConsignmentResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).EnableConsolidatedConsignment(inValue)
            ' The request and response wrapper objects are not returned; callers see only the
            ' Response payload.
            Return retVal.Body.Response
        End Function
        
        ''' <summary>
        ''' The interface member GetConsolidatedConsignments is implemented under this prefixed name
        ''' instead of its own. That leaves the plain name on the class to the Credential overload
        ''' below. If both were one-argument overloads with the same name, a call passing Nothing
        ''' could be ambiguous between them. Code holding a BriefManagerSoap reference still calls
        ''' the member by its plain name. Every operation whose plain overload takes only the
        ''' credential follows this pattern, so a new one of that shape needs the same prefix.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CCAPI_BriefManagerSoap_GetConsolidatedConsignments(ByVal request As braraVio.Web.CCAPI.GetConsolidatedConsignmentsRequest) As braraVio.Web.CCAPI.GetConsolidatedConsignmentsResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetConsolidatedConsignments
            ' Any fault the service returns comes out of Channel as a FaultException, and
            ' transport problems come out as CommunicationException or TimeoutException. This
            ' class catches none of them, so they reach the caller of the plain overload
            ' unchanged, and a caught CommunicationException can leave this client faulted.
            Return MyBase.Channel.GetConsolidatedConsignments(request)
        End Function
        
        ''' <summary>
        ''' Sends the credential alone, so the result can vary only with the account that credential
        ''' identifies and with the service's own state.
        ''' </summary>
        Public Function GetConsolidatedConsignments(ByVal Authentication As braraVio.Web.CCAPI.Credential) As braraVio.Web.CCAPI.GetConsolidatedConsignments_Response
            Dim inValue As braraVio.Web.CCAPI.GetConsolidatedConsignmentsRequest = New braraVio.Web.CCAPI.GetConsolidatedConsignmentsRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetConsolidatedConsignmentsRequestBody()
            inValue.Body.Authentication = Authentication
            ' The cast sends the call through the interface mapping, which lands on
            ' CCAPI_BriefManagerSoap_GetConsolidatedConsignments. Calling
            ' Me.GetConsolidatedConsignments(inValue) instead would find no class member of that
            ' name that accepts the request type.
            Dim retVal As braraVio.Web.CCAPI.GetConsolidatedConsignmentsResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetConsolidatedConsignments(inValue)
            ' If the reply has no Body, reading Response throws NullReferenceException. A Body
            ' whose Response is Nothing simply returns Nothing to the caller. The same holds for
            ' the return line of every plain overload in this class.
            Return retVal.Body.Response
        End Function
        
        ''' <summary>
        ''' This member keeps the plain name. The plain GetNotifications takes three arguments, so
        ''' it is the only one-argument member of that name and overload resolution has nothing to
        ''' choose between.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetNotifications(ByVal request As braraVio.Web.CCAPI.GetNotificationsRequest) As braraVio.Web.CCAPI.GetNotificationsResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetNotifications
            Return MyBase.Channel.GetNotifications(request)
        End Function
        
        ''' <summary>
        ''' StartDate is a Date value, not a nullable one, so it is always sent. Leaving it as
        ''' Nothing in VB yields Date.MinValue, which the service receives as a real date, not as an
        ''' absent filter. Open is sent whether it is True or False.
        ''' </summary>
        Public Function GetNotifications(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal StartDate As Date, ByVal Open As Boolean) As braraVio.Web.CCAPI.GetNotifications_Response
            Dim inValue As braraVio.Web.CCAPI.GetNotificationsRequest = New braraVio.Web.CCAPI.GetNotificationsRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetNotificationsRequestBody()
            inValue.Body.Authentication = Authentication
            ' The Date goes out as an xs:dateTime, and its Kind decides whether a time-zone marker
            ' is written. A Local, a Utc and an Unspecified value with the same clock time can
            ' therefore be read differently by the service, and this applies to every Date
            ' argument in this class.
            inValue.Body.StartDate = StartDate
            inValue.Body.Open = Open
            ' The call passes through the interface mapping to the GetNotifications wrapper member
            ' above and from there to Channel. If it throws, the unwrap on the next line never
            ' runs and the exception reaches the caller.
            Dim retVal As braraVio.Web.CCAPI.GetNotificationsResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetNotifications(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CCAPI_BriefManagerSoap_GetSignature(ByVal request As braraVio.Web.CCAPI.GetSignatureRequest) As braraVio.Web.CCAPI.GetSignatureResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetSignature
            ' GetSignature and GetSignatures are different operations. This one sends no GroupId
            ' and has its own response type, GetSignature_Response.
            Return MyBase.Channel.GetSignature(request)
        End Function
        
        Public Function GetSignature(ByVal Authentication As braraVio.Web.CCAPI.Credential) As braraVio.Web.CCAPI.GetSignature_Response
            Dim inValue As braraVio.Web.CCAPI.GetSignatureRequest = New braraVio.Web.CCAPI.GetSignatureRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetSignatureRequestBody()
            inValue.Body.Authentication = Authentication
            Dim retVal As braraVio.Web.CCAPI.GetSignatureResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetSignature(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetSignatures(ByVal request As braraVio.Web.CCAPI.GetSignaturesRequest) As braraVio.Web.CCAPI.GetSignaturesResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetSignatures
            ' This member keeps the plain name because the plain GetSignatures overload takes two
            ' arguments, so a one-argument call can only mean this member.
            Return MyBase.Channel.GetSignatures(request)
        End Function
        
        ''' <summary>
        ''' GroupId is passed unchanged. GetAttachments, GetUsersInGroup and GetCostObjects take the
        ''' same Credential and GroupId pair.
        ''' </summary>
        Public Function GetSignatures(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal GroupId As String) As braraVio.Web.CCAPI.GetSignatures_Response
            Dim inValue As braraVio.Web.CCAPI.GetSignaturesRequest = New braraVio.Web.CCAPI.GetSignaturesRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetSignaturesRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.GroupId = GroupId
            Dim retVal As braraVio.Web.CCAPI.GetSignaturesResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetSignatures(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CCAPI_BriefManagerSoap_GetAllowedFaxCountries(ByVal request As braraVio.Web.CCAPI.GetAllowedFaxCountriesRequest) As braraVio.Web.CCAPI.GetAllowedFaxCountriesResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetAllowedFaxCountries
            ' The wrapper is passed on as received. If a caller reuses one wrapper instance for
            ' several calls, each call sends whatever its Body holds at that moment.
            Return MyBase.Channel.GetAllowedFaxCountries(request)
        End Function
        
        ''' <summary>
        ''' A lookup whose only input is the credential. Each call is a full round trip, because the
        ''' client keeps no copy of earlier replies.
        ''' </summary>
        Public Function GetAllowedFaxCountries(ByVal Authentication As braraVio.Web.CCAPI.Credential) As braraVio.Web.CCAPI.GetAllowedFaxCountries_Response
            Dim inValue As braraVio.Web.CCAPI.GetAllowedFaxCountriesRequest = New braraVio.Web.CCAPI.GetAllowedFaxCountriesRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetAllowedFaxCountriesRequestBody()
            inValue.Body.Authentication = Authentication
            Dim retVal As braraVio.Web.CCAPI.GetAllowedFaxCountriesResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetAllowedFaxCountries(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CCAPI_BriefManagerSoap_GetAllowedSmsCountriesAndCodes(ByVal request As braraVio.Web.CCAPI.GetAllowedSmsCountriesAndCodesRequest) As braraVio.Web.CCAPI.GetAllowedSmsCountriesAndCodesResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetAllowedSmsCountriesAndCodes
            Return MyBase.Channel.GetAllowedSmsCountriesAndCodes(request)
        End Function
        
        ''' <summary>
        ''' Fax countries and SMS countries with codes come from separate operations with separate
        ''' response types. A caller that needs both makes two calls.
        ''' </summary>
        Public Function GetAllowedSmsCountriesAndCodes(ByVal Authentication As braraVio.Web.CCAPI.Credential) As braraVio.Web.CCAPI.GetAllowedSmsCountriesAndCodes_Response
            Dim inValue As braraVio.Web.CCAPI.GetAllowedSmsCountriesAndCodesRequest = New braraVio.Web.CCAPI.GetAllowedSmsCountriesAndCodesRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetAllowedSmsCountriesAndCodesRequestBody()
            inValue.Body.Authentication = Authentication
            Dim retVal As braraVio.Web.CCAPI.GetAllowedSmsCountriesAndCodesResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetAllowedSmsCountriesAndCodes(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CCAPI_BriefManagerSoap_CheckAuth(ByVal request As braraVio.Web.CCAPI.CheckAuthRequest) As braraVio.Web.CCAPI.CheckAuthResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.CheckAuth
            ' The request holds only the credential, so a fault here points at the endpoint, the
            ' binding or the credential, not at any job data.
            Return MyBase.Channel.CheckAuth(request)
        End Function
        
        ''' <summary>
        ''' Sends nothing but the credential.
        ''' </summary>
        Public Function CheckAuth(ByVal Authentication As braraVio.Web.CCAPI.Credential) As braraVio.Web.CCAPI.CheckAuth_Response
            Dim inValue As braraVio.Web.CCAPI.CheckAuthRequest = New braraVio.Web.CCAPI.CheckAuthRequest()
            inValue.Body = New braraVio.Web.CCAPI.CheckAuthRequestBody()
            inValue.Body.Authentication = Authentication
            Dim retVal As braraVio.Web.CCAPI.CheckAuthResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).CheckAuth(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CreateSms(ByVal request As braraVio.Web.CCAPI.CreateSmsRequest) As braraVio.Web.CCAPI.CreateSmsResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.CreateSms
            ' This member keeps the plain name because the plain CreateSms overload takes two
            ' arguments.
            Return MyBase.Channel.CreateSms(request)
        End Function
        
        ''' <summary>
        ''' Unlike CreateJob there is no File argument. Options is the only payload besides the
        ''' credential.
        ''' </summary>
        Public Function CreateSms(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal Options As braraVio.Web.CCAPI.Options) As braraVio.Web.CCAPI.CreateSms_Response
            Dim inValue As braraVio.Web.CCAPI.CreateSmsRequest = New braraVio.Web.CCAPI.CreateSmsRequest()
            inValue.Body = New braraVio.Web.CCAPI.CreateSmsRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.Options = Options
            Dim retVal As braraVio.Web.CCAPI.CreateSmsResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).CreateSms(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CreateJob(ByVal request As braraVio.Web.CCAPI.CreateJobRequest) As braraVio.Web.CCAPI.CreateJobResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.CreateJob
            ' This class never retries a call. If a CreateJob call times out, the client cannot
            ' tell whether the service created the job, and sending the same wrapper again issues
            ' a second, independent request.
            Return MyBase.Channel.CreateJob(request)
        End Function
        
        ''' <summary>
        ''' Takes the same Options and File as CalculatePrice, so one pair can be priced first and
        ''' then submitted unchanged.
        ''' </summary>
        Public Function CreateJob(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal Options As braraVio.Web.CCAPI.Options, ByVal File As braraVio.Web.CCAPI.File) As braraVio.Web.CCAPI.CreateJob_Response
            Dim inValue As braraVio.Web.CCAPI.CreateJobRequest = New braraVio.Web.CCAPI.CreateJobRequest()
            inValue.Body = New braraVio.Web.CCAPI.CreateJobRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.Options = Options
            ' File may be Nothing. It is stored unchanged, and only the service's reply shows how
            ' that was handled.
            inValue.Body.File = File
            Dim retVal As braraVio.Web.CCAPI.CreateJobResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).CreateJob(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CreateAdvertisingJob(ByVal request As braraVio.Web.CCAPI.CreateAdvertisingJobRequest) As braraVio.Web.CCAPI.CreateAdvertisingJobResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.CreateAdvertisingJob
            ' The Recipients bytes in a hand-built wrapper fall under the same message-size rules
            ' as in the plain overload below.
            Return MyBase.Channel.CreateAdvertisingJob(request)
        End Function
        
        ''' <summary>
        ''' Recipients is raw bytes, sent whole inside the SOAP body next to File. Under text
        ''' message encoding a byte array travels as base64, which is a third larger. For example,
        ''' 300,000 bytes become 400,000 characters, and the larger figure is what counts against
        ''' the service's message size limit.
        ''' </summary>
        Public Function CreateAdvertisingJob(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal Options As braraVio.Web.CCAPI.Options, ByVal File As braraVio.Web.CCAPI.File, ByVal Recipients() As Byte) As braraVio.Web.CCAPI.CreateAdvertisingJob_Response
            Dim inValue As braraVio.Web.CCAPI.CreateAdvertisingJobRequest = New braraVio.Web.CCAPI.CreateAdvertisingJobRequest()
            inValue.Body = New braraVio.Web.CCAPI.CreateAdvertisingJobRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.Options = Options
            inValue.Body.File = File
            ' Base64 turns each started group of three bytes into four characters, so lengths
            ' round up. For example, 10 bytes become 16 characters rather than about 13, and an
            ' empty array becomes zero characters.
            inValue.Body.Recipients = Recipients
            Dim retVal As braraVio.Web.CCAPI.CreateAdvertisingJobResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).CreateAdvertisingJob(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CreateBatchJob(ByVal request As braraVio.Web.CCAPI.CreateBatchJobRequest) As braraVio.Web.CCAPI.CreateBatchJobResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.CreateBatchJob
            ' One request carries the whole batch, and this class does not split it. If the
            ' message breaks a size or time limit, the whole call fails and no file is sent
            ' separately.
            Return MyBase.Channel.CreateBatchJob(request)
        End Function
        
        ''' <summary>
        ''' All Files go out in one request message. The combined size of the batch, not the size of
        ''' each file, is what meets the service's message limit. An empty array or Nothing is
        ''' passed on unchanged.
        ''' </summary>
        Public Function CreateBatchJob(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal Options As braraVio.Web.CCAPI.Options, ByVal Files() As braraVio.Web.CCAPI.File) As braraVio.Web.CCAPI.CreateBatchJob_Response
            ' A large batch must be written within the binding's SendTimeout, one minute by
            ' default on the standard bindings. Otherwise the call fails with TimeoutException,
            ' and the client cannot tell whether the service received the batch.
            Dim inValue As braraVio.Web.CCAPI.CreateBatchJobRequest = New braraVio.Web.CCAPI.CreateBatchJobRequest()
            inValue.Body = New braraVio.Web.CCAPI.CreateBatchJobRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.Options = Options
            ' The array itself is stored, not a copy of it. Another thread that changes its
            ' elements while the call runs changes what is serialized.
            inValue.Body.Files = Files
            Dim retVal As braraVio.Web.CCAPI.CreateBatchJobResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).CreateBatchJob(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetJobStatus(ByVal request As braraVio.Web.CCAPI.GetJobStatusRequest) As braraVio.Web.CCAPI.GetJobStatusResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetJobStatus
            ' This member keeps the plain name because the plain GetJobStatus overload takes two
            ' arguments.
            Return MyBase.Channel.GetJobStatus(request)
        End Function
        
        ''' <summary>
        ''' The response type is spelled GetJobstatus_Response, with a lowercase s, and code naming
        ''' it must use that spelling.
        ''' </summary>
        Public Function GetJobStatus(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal JobId As String) As braraVio.Web.CCAPI.GetJobstatus_Response
            ' The request wrapper is GetJobStatusRequest with a capital S. Only the payload type
            ' returned by this overload has the lowercase s.
            Dim inValue As braraVio.Web.CCAPI.GetJobStatusRequest = New braraVio.Web.CCAPI.GetJobStatusRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetJobStatusRequestBody()
            inValue.Body.Authentication = Authentication
            ' JobId is sent unchecked. An empty or Nothing id is reported only through the
            ' service's reply or fault.
            inValue.Body.JobId = JobId
            Dim retVal As braraVio.Web.CCAPI.GetJobStatusResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetJobStatus(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetJobIdFromClientTransactionId(ByVal request As braraVio.Web.CCAPI.GetJobIdFromClientTransactionIdRequest) As braraVio.Web.CCAPI.GetJobIdFromClientTransactionIdResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetJobIdFromClientTransactionId
            Return MyBase.Channel.GetJobIdFromClientTransactionId(request)
        End Function
        
        ''' <summary>
        ''' ClientTransactionId is sent exactly as given, with no trimming, case change or format
        ''' check. Whether a lookup matches therefore depends entirely on the string the caller
        ''' passes.
        ''' </summary>
        Public Function GetJobIdFromClientTransactionId(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal ClientTransactionId As String) As braraVio.Web.CCAPI.GetJobIdFromClientTransactionId_Response
            Dim inValue As braraVio.Web.CCAPI.GetJobIdFromClientTransactionIdRequest = New braraVio.Web.CCAPI.GetJobIdFromClientTransactionIdRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetJobIdFromClientTransactionIdRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.ClientTransactionId = ClientTransactionId
            Dim retVal As braraVio.Web.CCAPI.GetJobIdFromClientTransactionIdResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetJobIdFromClientTransactionId(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function PreviewDocumentFirstPage(ByVal request As braraVio.Web.CCAPI.PreviewDocumentFirstPageRequest) As braraVio.Web.CCAPI.PreviewDocumentFirstPageResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.PreviewDocumentFirstPage
            ' This member keeps the plain name because the plain overload takes six arguments.
            Return MyBase.Channel.PreviewDocumentFirstPage(request)
        End Function
        
        ''' <summary>
        ''' Enveloping and width are bare Integers sent unchecked. grayOut and highlight are always
        ''' sent, False included.
        ''' </summary>
        Public Function PreviewDocumentFirstPage(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal PdfFile As braraVio.Web.CCAPI.File, ByVal Enveloping As Integer, ByVal grayOut As Boolean, ByVal highlight As Boolean, ByVal width As Integer) As braraVio.Web.CCAPI.PreviewDocumentFirstPage_Response
            ' Enveloping and width are both Integer, and grayOut and highlight are both Boolean.
            ' Swapping either pair in a positional call still compiles and sends the wrong values
            ' without any error. Named arguments make such calls easier to check.
            Dim inValue As braraVio.Web.CCAPI.PreviewDocumentFirstPageRequest = New braraVio.Web.CCAPI.PreviewDocumentFirstPageRequest()
            inValue.Body = New braraVio.Web.CCAPI.PreviewDocumentFirstPageRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.PdfFile = PdfFile
            ' Enveloping is not checked against GetAvailableEnvelopingMethods or any other list
            ' here. A value the service does not recognize shows up only in its reply.
            inValue.Body.Enveloping = Enveloping
            inValue.Body.grayOut = grayOut
            inValue.Body.highlight = highlight
            inValue.Body.width = width
            Dim retVal As braraVio.Web.CCAPI.PreviewDocumentFirstPageResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).PreviewDocumentFirstPage(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function PreviewDocumentRecipient(ByVal request As braraVio.Web.CCAPI.PreviewDocumentRecipientRequest) As braraVio.Web.CCAPI.PreviewDocumentRecipientResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.PreviewDocumentRecipient
            Return MyBase.Channel.PreviewDocumentRecipient(request)
        End Function
        
        ''' <summary>
        ''' Sends the same three arguments as GetDocumentRecipient. The two differ only in operation
        ''' and response type.
        ''' </summary>
        Public Function PreviewDocumentRecipient(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal PdfFile As braraVio.Web.CCAPI.File, ByVal Enveloping As Integer) As braraVio.Web.CCAPI.PreviewDocumentRecipient_Response
            ' PdfFile is of the same File type that the job operations call File. The Body
            ' property assigned below, not the parameter name, decides which field receives it.
            Dim inValue As braraVio.Web.CCAPI.PreviewDocumentRecipientRequest = New braraVio.Web.CCAPI.PreviewDocumentRecipientRequest()
            inValue.Body = New braraVio.Web.CCAPI.PreviewDocumentRecipientRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.PdfFile = PdfFile
            inValue.Body.Enveloping = Enveloping
            Dim retVal As braraVio.Web.CCAPI.PreviewDocumentRecipientResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).PreviewDocumentRecipient(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetDocumentRecipient(ByVal request As braraVio.Web.CCAPI.GetDocumentRecipientRequest) As braraVio.Web.CCAPI.GetDocumentRecipientResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetDocumentRecipient
            Return MyBase.Channel.GetDocumentRecipient(request)
        End Function
        
        ''' <summary>
        ''' Same arguments as PreviewDocumentRecipient, with a separate operation and response type.
        ''' </summary>
        Public Function GetDocumentRecipient(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal PdfFile As braraVio.Web.CCAPI.File, ByVal Enveloping As Integer) As braraVio.Web.CCAPI.GetDocumentRecipient_Response
            Dim inValue As braraVio.Web.CCAPI.GetDocumentRecipientRequest = New braraVio.Web.CCAPI.GetDocumentRecipientRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetDocumentRecipientRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.PdfFile = PdfFile
            ' Enveloping goes out unchecked, as it does in the preview operations.
            inValue.Body.Enveloping = Enveloping
            Dim retVal As braraVio.Web.CCAPI.GetDocumentRecipientResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetDocumentRecipient(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CalculateAdvertisingJob(ByVal request As braraVio.Web.CCAPI.CalculateAdvertisingJobRequest) As braraVio.Web.CCAPI.CalculateAdvertisingJobResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.CalculateAdvertisingJob
            Return MyBase.Channel.CalculateAdvertisingJob(request)
        End Function
        
        ''' <summary>
        ''' Prices from the document and the recipient bytes. CalculateAdvertisingJobInput below
        ''' prices from counts instead and sends no file.
        ''' </summary>
        Public Function CalculateAdvertisingJob(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal File As braraVio.Web.CCAPI.File, ByVal Recipients() As Byte) As braraVio.Web.CCAPI.CalculateAdvertisingJob_Response
            Dim inValue As braraVio.Web.CCAPI.CalculateAdvertisingJobRequest = New braraVio.Web.CCAPI.CalculateAdvertisingJobRequest()
            inValue.Body = New braraVio.Web.CCAPI.CalculateAdvertisingJobRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.File = File
            ' Recipients is a Byte array here, as it is in CreateAdvertisingJob. Its encoded size
            ' grows the same way, and this class does nothing to link a price computed here to a
            ' later submission.
            inValue.Body.Recipients = Recipients
            Dim retVal As braraVio.Web.CCAPI.CalculateAdvertisingJobResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).CalculateAdvertisingJob(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CalculateAdvertisingJobInput(ByVal request As braraVio.Web.CCAPI.CalculateAdvertisingJobInputRequest) As braraVio.Web.CCAPI.CalculateAdvertisingJobInputResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.CalculateAdvertisingJobInput
            Return MyBase.Channel.CalculateAdvertisingJobInput(request)
        End Function
        
        ''' <summary>
        ''' Zero or negative Pages and recipient counts are not rejected here; the service decides.
        ''' NotePaperWeight is an Integer passed as given, separate from the HeavyPaper flag, and
        ''' both are always sent.
        ''' </summary>
        Public Function CalculateAdvertisingJobInput(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal Pages As Integer, ByVal Color As Boolean, ByVal Duplex As Boolean, ByVal Enveloping As Integer, ByVal RecipientsNational As Integer, ByVal RecipientsInternational As Integer, ByVal HeavyPaper As Boolean, ByVal NotePaperWeight As Integer, ByVal OwnPaper As Boolean) As braraVio.Web.CCAPI.CalculateAdvertisingJobInput_Response
            ' Nine arguments follow the credential: five Integers and four Booleans, several of
            ' them next to each other. For example, passing 200 national and 50 international
            ' recipients in swapped positions compiles and asks for a price for 50 national and
            ' 200 international. Named arguments guard against this.
            Dim inValue As braraVio.Web.CCAPI.CalculateAdvertisingJobInputRequest = New braraVio.Web.CCAPI.CalculateAdvertisingJobInputRequest()
            inValue.Body = New braraVio.Web.CCAPI.CalculateAdvertisingJobInputRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.Pages = Pages
            inValue.Body.Color = Color
            inValue.Body.Duplex = Duplex
            inValue.Body.Enveloping = Enveloping
            inValue.Body.RecipientsNational = RecipientsNational
            inValue.Body.RecipientsInternational = RecipientsInternational
            inValue.Body.HeavyPaper = HeavyPaper
            ' NotePaperWeight is taken as a plain Integer with no unit or range stated anywhere
            ' here, so the value is sent as the caller gives it.
            inValue.Body.NotePaperWeight = NotePaperWeight
            inValue.Body.OwnPaper = OwnPaper
            Dim retVal As braraVio.Web.CCAPI.CalculateAdvertisingJobInputResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).CalculateAdvertisingJobInput(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CalculatePrice(ByVal request As braraVio.Web.CCAPI.CalculatePriceRequest) As braraVio.Web.CCAPI.CalculatePriceResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.CalculatePrice
            ' This member keeps the plain name because the plain CalculatePrice overload takes
            ' three arguments.
            Return MyBase.Channel.CalculatePrice(request)
        End Function
        
        ''' <summary>
        ''' Nothing here links this price to a later CreateJob. The service receives two unrelated
        ''' requests, even if the caller passes the same Options and File objects to both.
        ''' </summary>
        Public Function CalculatePrice(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal Options As braraVio.Web.CCAPI.Options, ByVal File As braraVio.Web.CCAPI.File) As braraVio.Web.CCAPI.CalculatePrice_Response
            Dim inValue As braraVio.Web.CCAPI.CalculatePriceRequest = New braraVio.Web.CCAPI.CalculatePriceRequest()
            inValue.Body = New braraVio.Web.CCAPI.CalculatePriceRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.Options = Options
            inValue.Body.File = File
            Dim retVal As braraVio.Web.CCAPI.CalculatePriceResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).CalculatePrice(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CalculatePriceShort(ByVal request As braraVio.Web.CCAPI.CalculatePriceShortRequest) As braraVio.Web.CCAPI.CalculatePriceShortResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.CalculatePriceShort
            Return MyBase.Channel.CalculatePriceShort(request)
        End Function
        
        ''' <summary>
        ''' Returns CalculatePriceInput_Response, the same type as CalculatePriceInput. The two
        ''' differ in what they send. This overload sends the PageWithRecipient bytes plus
        ''' Attachments and TackAttachments, but no Postage. Enveloping, Transport, Attachments and
        ''' PaymentForm are bare Integers passed on unchecked. The SMS and fax strings are sent
        ''' unchanged whatever Transport is set to.
        ''' </summary>
        Public Function CalculatePriceShort(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal PageWithRecipient() As Byte, ByVal Pages As Integer, ByVal Color As Boolean, ByVal Duplex As Boolean, ByVal Enveloping As Integer, ByVal Transport As Integer, ByVal Attachments As Integer, ByVal TackAttachments As Boolean, ByVal SmsRecipient As String, ByVal FaxRecipient As String, ByVal SmsMessage As String, ByVal PaymentForm As Integer) As braraVio.Web.CCAPI.CalculatePriceInput_Response
            ' Twelve arguments follow the credential. Enveloping, Transport and Attachments are
            ' adjacent Integers, and SmsRecipient, FaxRecipient and SmsMessage are adjacent
            ' Strings. For example, passing Enveloping 2 and Transport 1 in swapped positions
            ' compiles and sends Enveloping 1 and Transport 2. Named arguments make the mapping
            ' visible.
            Dim inValue As braraVio.Web.CCAPI.CalculatePriceShortRequest = New braraVio.Web.CCAPI.CalculatePriceShortRequest()
            inValue.Body = New braraVio.Web.CCAPI.CalculatePriceShortRequestBody()
            inValue.Body.Authentication = Authentication
            ' PageWithRecipient is base64-encoded like every Byte array in this class, so its size
            ' on the wire grows by about a third. Nothing is stored unchanged.
            inValue.Body.PageWithRecipient = PageWithRecipient
            inValue.Body.Pages = Pages
            inValue.Body.Color = Color
            inValue.Body.Duplex = Duplex
            inValue.Body.Enveloping = Enveloping
            inValue.Body.Transport = Transport
            inValue.Body.Attachments = Attachments
            inValue.Body.TackAttachments = TackAttachments
            inValue.Body.SmsRecipient = SmsRecipient
            inValue.Body.FaxRecipient = FaxRecipient
            inValue.Body.SmsMessage = SmsMessage
            inValue.Body.PaymentForm = PaymentForm
            Dim retVal As braraVio.Web.CCAPI.CalculatePriceShortResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).CalculatePriceShort(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CalculatePriceInput(ByVal request As braraVio.Web.CCAPI.CalculatePriceInputRequest) As braraVio.Web.CCAPI.CalculatePriceInputResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.CalculatePriceInput
            Return MyBase.Channel.CalculatePriceInput(request)
        End Function
        
        ''' <summary>
        ''' Takes counts and flags instead of a document. Postage takes the place of the page bytes
        ''' and attachment fields that CalculatePriceShort sends. None of the Integer codes is
        ''' range-checked before sending.
        ''' </summary>
        Public Function CalculatePriceInput(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal Pages As Integer, ByVal Color As Boolean, ByVal Duplex As Boolean, ByVal Enveloping As Integer, ByVal Postage As Integer, ByVal Transport As Integer, ByVal SmsRecipient As String, ByVal FaxRecipient As String, ByVal SmsMessage As String, ByVal PaymentForm As Integer) As braraVio.Web.CCAPI.CalculatePriceInput_Response
            ' Enveloping, Postage and Transport are adjacent Integers here, and the three SMS and
            ' fax Strings are adjacent too. A mix-up within either group compiles and is sent as
            ' it is, so named arguments are the only guard.
            Dim inValue As braraVio.Web.CCAPI.CalculatePriceInputRequest = New braraVio.Web.CCAPI.CalculatePriceInputRequest()
            inValue.Body = New braraVio.Web.CCAPI.CalculatePriceInputRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.Pages = Pages
            inValue.Body.Color = Color
            inValue.Body.Duplex = Duplex
            inValue.Body.Enveloping = Enveloping
            inValue.Body.Postage = Postage
            inValue.Body.Transport = Transport
            inValue.Body.SmsRecipient = SmsRecipient
            inValue.Body.FaxRecipient = FaxRecipient
            inValue.Body.SmsMessage = SmsMessage
            inValue.Body.PaymentForm = PaymentForm
            Dim retVal As braraVio.Web.CCAPI.CalculatePriceInputResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).CalculatePriceInput(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CCAPI_BriefManagerSoap_GetContingent(ByVal request As braraVio.Web.CCAPI.GetContingentRequest) As braraVio.Web.CCAPI.GetContingentResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetContingent
            Return MyBase.Channel.GetContingent(request)
        End Function
        
        ''' <summary>
        ''' The plain name belongs to this overload. The wrapper-level member is reached as
        ''' CCAPI_BriefManagerSoap_GetContingent or through a BriefManagerSoap reference.
        ''' </summary>
        Public Function GetContingent(ByVal Authentication As braraVio.Web.CCAPI.Credential) As braraVio.Web.CCAPI.GetContingent_Response
            Dim inValue As braraVio.Web.CCAPI.GetContingentRequest = New braraVio.Web.CCAPI.GetContingentRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetContingentRequestBody()
            inValue.Body.Authentication = Authentication
            Dim retVal As braraVio.Web.CCAPI.GetContingentResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetContingent(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CCAPI_BriefManagerSoap_GetAvailableEnvelopingMethods(ByVal request As braraVio.Web.CCAPI.GetAvailableEnvelopingMethodsRequest) As braraVio.Web.CCAPI.GetAvailableEnvelopingMethodsResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetAvailableEnvelopingMethods
            Return MyBase.Channel.GetAvailableEnvelopingMethods(request)
        End Function
        
        ''' <summary>
        ''' No value from this reply is used anywhere else in this class. The Enveloping Integers
        ''' taken by the preview and pricing calls are never checked against it.
        ''' </summary>
        Public Function GetAvailableEnvelopingMethods(ByVal Authentication As braraVio.Web.CCAPI.Credential) As braraVio.Web.CCAPI.GetAvailableEnvelopingMethods_Response
            Dim inValue As braraVio.Web.CCAPI.GetAvailableEnvelopingMethodsRequest = New braraVio.Web.CCAPI.GetAvailableEnvelopingMethodsRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetAvailableEnvelopingMethodsRequestBody()
            inValue.Body.Authentication = Authentication
            Dim retVal As braraVio.Web.CCAPI.GetAvailableEnvelopingMethodsResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetAvailableEnvelopingMethods(inValue)
            Return retVal.Body.Response
        End Function
        
        ''' <summary>
        ''' Prefixed for the same reason as CCAPI_BriefManagerSoap_GetConsolidatedConsignments. The
        ''' operation is spelled Methodes, while its response type is spelled Methods. Both names
        ''' stand as given, and this member must keep matching the interface member named in
        ''' Implements.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CCAPI_BriefManagerSoap_GetAvailablePaperMethodes(ByVal request As braraVio.Web.CCAPI.GetAvailablePaperMethodesRequest) As braraVio.Web.CCAPI.GetAvailablePaperMethodesResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetAvailablePaperMethodes
            Return MyBase.Channel.GetAvailablePaperMethodes(request)
        End Function
        
        ''' <summary>
        ''' The return type is GetAvailablePaperMethods_Response, without the e that the operation
        ''' name carries.
        ''' </summary>
        Public Function GetAvailablePaperMethodes(ByVal Authentication As braraVio.Web.CCAPI.Credential) As braraVio.Web.CCAPI.GetAvailablePaperMethods_Response
            Dim inValue As braraVio.Web.CCAPI.GetAvailablePaperMethodesRequest = New braraVio.Web.CCAPI.GetAvailablePaperMethodesRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetAvailablePaperMethodesRequestBody()
            inValue.Body.Authentication = Authentication
            Dim retVal As braraVio.Web.CCAPI.GetAvailablePaperMethodesResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetAvailablePaperMethodes(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CCAPI_BriefManagerSoap_GetAvailableConvertMethods(ByVal request As braraVio.Web.CCAPI.GetAvailableConvertMethodsRequest) As braraVio.Web.CCAPI.GetAvailableConvertMethodsResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetAvailableConvertMethods
            Return MyBase.Channel.GetAvailableConvertMethods(request)
        End Function
        
        ''' <summary>
        ''' As with the other Available lookups, the client does not hold the result. A caller that
        ''' needs it across several calls must keep its own copy.
        ''' </summary>
        Public Function GetAvailableConvertMethods(ByVal Authentication As braraVio.Web.CCAPI.Credential) As braraVio.Web.CCAPI.GetAvailableConvertMethods_Response
            Dim inValue As braraVio.Web.CCAPI.GetAvailableConvertMethodsRequest = New braraVio.Web.CCAPI.GetAvailableConvertMethodsRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetAvailableConvertMethodsRequestBody()
            inValue.Body.Authentication = Authentication
            Dim retVal As braraVio.Web.CCAPI.GetAvailableConvertMethodsResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetAvailableConvertMethods(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CCAPI_BriefManagerSoap_GetSupportedFileFormats(ByVal request As braraVio.Web.CCAPI.GetSupportedFileFormatsRequest) As braraVio.Web.CCAPI.GetSupportedFileFormatsResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetSupportedFileFormats
            Return MyBase.Channel.GetSupportedFileFormats(request)
        End Function
        
        ''' <summary>
        ''' Nothing in this class compares a File's format with this list before CreateJob or
        ''' CalculatePrice. A caller that wants that check must fetch this reply and compare the
        ''' formats itself.
        ''' </summary>
        Public Function GetSupportedFileFormats(ByVal Authentication As braraVio.Web.CCAPI.Credential) As braraVio.Web.CCAPI.GetSupportedFileFormats_Response
            Dim inValue As braraVio.Web.CCAPI.GetSupportedFileFormatsRequest = New braraVio.Web.CCAPI.GetSupportedFileFormatsRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetSupportedFileFormatsRequestBody()
            inValue.Body.Authentication = Authentication
            Dim retVal As braraVio.Web.CCAPI.GetSupportedFileFormatsResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetSupportedFileFormats(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CCAPI_BriefManagerSoap_GetAvailableDeliverByMethods(ByVal request As braraVio.Web.CCAPI.GetAvailableDeliverByMethodsRequest) As braraVio.Web.CCAPI.GetAvailableDeliverByMethodsResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetAvailableDeliverByMethods
            Return MyBase.Channel.GetAvailableDeliverByMethods(request)
        End Function
        
        ''' <summary>
        ''' Each call asks the service again; no earlier reply is reused.
        ''' </summary>
        Public Function GetAvailableDeliverByMethods(ByVal Authentication As braraVio.Web.CCAPI.Credential) As braraVio.Web.CCAPI.GetAvailableDeliverByMethods_Response
            Dim inValue As braraVio.Web.CCAPI.GetAvailableDeliverByMethodsRequest = New braraVio.Web.CCAPI.GetAvailableDeliverByMethodsRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetAvailableDeliverByMethodsRequestBody()
            inValue.Body.Authentication = Authentication
            Dim retVal As braraVio.Web.CCAPI.GetAvailableDeliverByMethodsResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetAvailableDeliverByMethods(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetAttachments(ByVal request As braraVio.Web.CCAPI.GetAttachmentsRequest) As braraVio.Web.CCAPI.GetAttachmentsResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetAttachments
            ' This member keeps the plain name because the plain GetAttachments overload takes two
            ' arguments.
            Return MyBase.Channel.GetAttachments(request)
        End Function
        
        Public Function GetAttachments(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal GroupId As String) As braraVio.Web.CCAPI.GetAttachments_Response
            Dim inValue As braraVio.Web.CCAPI.GetAttachmentsRequest = New braraVio.Web.CCAPI.GetAttachmentsRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetAttachmentsRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.GroupId = GroupId
            Dim retVal As braraVio.Web.CCAPI.GetAttachmentsResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetAttachments(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CCAPI_BriefManagerSoap_GetUserGroups(ByVal request As braraVio.Web.CCAPI.GetUserGroupsRequest) As braraVio.Web.CCAPI.GetUserGroupsResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetUserGroups
            Return MyBase.Channel.GetUserGroups(request)
        End Function
        
        ''' <summary>
        ''' This overload takes only the credential, while GetUsersInGroup, GetCostObjects,
        ''' GetAttachments and GetSignatures also take a GroupId. This class never takes that id
        ''' from this reply, so the caller must pass it on itself.
        ''' </summary>
        Public Function GetUserGroups(ByVal Authentication As braraVio.Web.CCAPI.Credential) As braraVio.Web.CCAPI.GetUserGroups_Response
            Dim inValue As braraVio.Web.CCAPI.GetUserGroupsRequest = New braraVio.Web.CCAPI.GetUserGroupsRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetUserGroupsRequestBody()
            inValue.Body.Authentication = Authentication
            Dim retVal As braraVio.Web.CCAPI.GetUserGroupsResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetUserGroups(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetUsersInGroup(ByVal request As braraVio.Web.CCAPI.GetUsersInGroupRequest) As braraVio.Web.CCAPI.GetUsersInGroupResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetUsersInGroup
            Return MyBase.Channel.GetUsersInGroup(request)
        End Function
        
        ''' <summary>
        ''' GroupId is sent unchanged, as it is in the other group-scoped calls.
        ''' </summary>
        Public Function GetUsersInGroup(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal GroupId As String) As braraVio.Web.CCAPI.GetUsersInGroup_Response
            Dim inValue As braraVio.Web.CCAPI.GetUsersInGroupRequest = New braraVio.Web.CCAPI.GetUsersInGroupRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetUsersInGroupRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.GroupId = GroupId
            Dim retVal As braraVio.Web.CCAPI.GetUsersInGroupResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetUsersInGroup(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetCostObjects(ByVal request As braraVio.Web.CCAPI.GetCostObjectsRequest) As braraVio.Web.CCAPI.GetCostObjectsResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetCostObjects
            Return MyBase.Channel.GetCostObjects(request)
        End Function
        
        ''' <summary>
        ''' An empty or Nothing GroupId is not replaced by any default here.
        ''' </summary>
        Public Function GetCostObjects(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal GroupId As String) As braraVio.Web.CCAPI.GetCostObjects_Response
            Dim inValue As braraVio.Web.CCAPI.GetCostObjectsRequest = New braraVio.Web.CCAPI.GetCostObjectsRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetCostObjectsRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.GroupId = GroupId
            Dim retVal As braraVio.Web.CCAPI.GetCostObjectsResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetCostObjects(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetAttachmentPreview(ByVal request As braraVio.Web.CCAPI.GetAttachmentPreviewRequest) As braraVio.Web.CCAPI.GetAttachmentPreviewResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetAttachmentPreview
            Return MyBase.Channel.GetAttachmentPreview(request)
        End Function
        
        ''' <summary>
        ''' FirstPageOnly is always sent, False included.
        ''' </summary>
        Public Function GetAttachmentPreview(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal AttachmentId As String, ByVal FirstPageOnly As Boolean) As braraVio.Web.CCAPI.GetAttachmentPreview_Response
            Dim inValue As braraVio.Web.CCAPI.GetAttachmentPreviewRequest = New braraVio.Web.CCAPI.GetAttachmentPreviewRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetAttachmentPreviewRequestBody()
            inValue.Body.Authentication = Authentication
            ' AttachmentId goes out unchecked. GetAttachment below takes the same kind of id
            ' string.
            inValue.Body.AttachmentId = AttachmentId
            inValue.Body.FirstPageOnly = FirstPageOnly
            Dim retVal As braraVio.Web.CCAPI.GetAttachmentPreviewResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetAttachmentPreview(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CreateCircularJob(ByVal request As braraVio.Web.CCAPI.CreateCircularJobRequest) As braraVio.Web.CCAPI.CreateCircularJobResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.CreateCircularJob
            ' This member keeps the plain name because the plain CreateCircularJob overload takes
            ' five arguments.
            Return MyBase.Channel.CreateCircularJob(request)
        End Function
        
        ''' <summary>
        ''' PageMark and PageCount are sent as given. The proxy does not check either against File,
        ''' and a PageCount of zero or less is not rejected here.
        ''' </summary>
        Public Function CreateCircularJob(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal Options As braraVio.Web.CCAPI.Options, ByVal File As braraVio.Web.CCAPI.File, ByVal PageMark As String, ByVal PageCount As Integer) As braraVio.Web.CCAPI.CreateCircularJob_Response
            Dim inValue As braraVio.Web.CCAPI.CreateCircularJobRequest = New braraVio.Web.CCAPI.CreateCircularJobRequest()
            inValue.Body = New braraVio.Web.CCAPI.CreateCircularJobRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.Options = Options
            inValue.Body.File = File
            ' PageMark is stored as given, including Nothing or an empty string. The proxy does
            ' not search File for it.
            inValue.Body.PageMark = PageMark
            inValue.Body.PageCount = PageCount
            Dim retVal As braraVio.Web.CCAPI.CreateCircularJobResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).CreateCircularJob(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CreateSerialJob(ByVal request As braraVio.Web.CCAPI.CreateSerialJobRequest) As braraVio.Web.CCAPI.CreateSerialJobResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.CreateSerialJob
            Return MyBase.Channel.CreateSerialJob(request)
        End Function
        
        ''' <summary>
        ''' RecipientsCSV is raw bytes. The proxy neither parses nor checks the CSV, so problems
        ''' with its encoding or layout show up only in the service's response or fault. Its size
        ''' grows under base64 as described for CreateAdvertisingJob.
        ''' </summary>
        Public Function CreateSerialJob(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal Options As braraVio.Web.CCAPI.Options, ByVal File As braraVio.Web.CCAPI.File, ByVal RecipientsCSV() As Byte) As braraVio.Web.CCAPI.CreateSerialJob_Response
            ' The same argument order as CreateJob, with RecipientsCSV added at the end.
            Dim inValue As braraVio.Web.CCAPI.CreateSerialJobRequest = New braraVio.Web.CCAPI.CreateSerialJobRequest()
            inValue.Body = New braraVio.Web.CCAPI.CreateSerialJobRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.Options = Options
            inValue.Body.File = File
            inValue.Body.RecipientsCSV = RecipientsCSV
            Dim retVal As braraVio.Web.CCAPI.CreateSerialJobResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).CreateSerialJob(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetAttachment(ByVal request As braraVio.Web.CCAPI.GetAttachmentRequest) As braraVio.Web.CCAPI.GetAttachmentResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetAttachment
            Return MyBase.Channel.GetAttachment(request)
        End Function
        
        ''' <summary>
        ''' The whole reply must fit within the binding's MaxReceivedMessageSize, 65,536 bytes by
        ''' default on the standard bindings. A larger reply fails with a CommunicationException
        ''' before this method returns anything, so raise the quota before expecting large results.
        ''' </summary>
        Public Function GetAttachment(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal AttachmentId As String) As braraVio.Web.CCAPI.GetAttachment_Response
            Dim inValue As braraVio.Web.CCAPI.GetAttachmentRequest = New braraVio.Web.CCAPI.GetAttachmentRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetAttachmentRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.AttachmentId = AttachmentId
            Dim retVal As braraVio.Web.CCAPI.GetAttachmentResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetAttachment(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CCAPI_BriefManagerSoap_GetAvailableAttachmentMethodes(ByVal request As braraVio.Web.CCAPI.GetAvailableAttachmentMethodesRequest) As braraVio.Web.CCAPI.GetAvailableAttachmentMethodesResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetAvailableAttachmentMethodes
            Return MyBase.Channel.GetAvailableAttachmentMethodes(request)
        End Function
        
        ''' <summary>
        ''' As with the paper operation, the name is spelled Methodes and the return type
        ''' GetAvailableAttachmentMethods_Response.
        ''' </summary>
        Public Function GetAvailableAttachmentMethodes(ByVal Authentication As braraVio.Web.CCAPI.Credential) As braraVio.Web.CCAPI.GetAvailableAttachmentMethods_Response
            Dim inValue As braraVio.Web.CCAPI.GetAvailableAttachmentMethodesRequest = New braraVio.Web.CCAPI.GetAvailableAttachmentMethodesRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetAvailableAttachmentMethodesRequestBody()
            inValue.Body.Authentication = Authentication
            Dim retVal As braraVio.Web.CCAPI.GetAvailableAttachmentMethodesResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetAvailableAttachmentMethodes(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetJobsList(ByVal request As braraVio.Web.CCAPI.GetJobsListRequest) As braraVio.Web.CCAPI.GetJobsListResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetJobsList
            Return MyBase.Channel.GetJobsList(request)
        End Function
        
        ''' <summary>
        ''' Status is a bare Integer passed through unchecked. StartDate and EndDate are
        ''' non-nullable, so both are always sent, and nothing here checks that StartDate comes
        ''' before EndDate. GetJobs takes the same four arguments but returns a different response
        ''' type.
        ''' </summary>
        Public Function GetJobsList(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal Status As Integer, ByVal StartDate As Date, ByVal EndDate As Date) As braraVio.Web.CCAPI.GetJobsList_Response
            Dim inValue As braraVio.Web.CCAPI.GetJobsListRequest = New braraVio.Web.CCAPI.GetJobsListRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetJobsListRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.Status = Status
            inValue.Body.StartDate = StartDate
            inValue.Body.EndDate = EndDate
            Dim retVal As braraVio.Web.CCAPI.GetJobsListResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetJobsList(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetJobs(ByVal request As braraVio.Web.CCAPI.GetJobsRequest) As braraVio.Web.CCAPI.GetJobsResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetJobs
            Return MyBase.Channel.GetJobs(request)
        End Function
        
        ''' <summary>
        ''' Same arguments as GetJobsList. GetJobs_Response is also the return type of
        ''' GetJobsByReferenceId and GetJobsToApprove, so one handler can serve all three.
        ''' </summary>
        Public Function GetJobs(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal Status As Integer, ByVal StartDate As Date, ByVal EndDate As Date) As braraVio.Web.CCAPI.GetJobs_Response
            ' Status, StartDate and EndDate go into the same Body properties as in GetJobsList.
            ' Switching between the two overloads changes which operation is called and which type
            ' comes back, not the filter that is sent.
            Dim inValue As braraVio.Web.CCAPI.GetJobsRequest = New braraVio.Web.CCAPI.GetJobsRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetJobsRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.Status = Status
            inValue.Body.StartDate = StartDate
            inValue.Body.EndDate = EndDate
            Dim retVal As braraVio.Web.CCAPI.GetJobsResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetJobs(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetJobsByReferenceId(ByVal request As braraVio.Web.CCAPI.GetJobsByReferenceIdRequest) As braraVio.Web.CCAPI.GetJobsByReferenceIdResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetJobsByReferenceId
            Return MyBase.Channel.GetJobsByReferenceId(request)
        End Function
        
        ''' <summary>
        ''' Returns GetJobs_Response, the same type as GetJobs, although the request carries only a
        ''' ReferenceId.
        ''' </summary>
        Public Function GetJobsByReferenceId(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal ReferenceId As String) As braraVio.Web.CCAPI.GetJobs_Response
            ' ReferenceId goes out unchanged. Unlike GetJobs, no Status or date range is sent.
            Dim inValue As braraVio.Web.CCAPI.GetJobsByReferenceIdRequest = New braraVio.Web.CCAPI.GetJobsByReferenceIdRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetJobsByReferenceIdRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.ReferenceId = ReferenceId
            Dim retVal As braraVio.Web.CCAPI.GetJobsByReferenceIdResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetJobsByReferenceId(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CCAPI_BriefManagerSoap_GetAvailableJobStatusMethods(ByVal request As braraVio.Web.CCAPI.GetAvailableJobStatusMethodsRequest) As braraVio.Web.CCAPI.GetAvailableJobStatusMethodsResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetAvailableJobStatusMethods
            Return MyBase.Channel.GetAvailableJobStatusMethods(request)
        End Function
        
        ''' <summary>
        ''' The Status Integers taken by GetJobsList and GetJobs are never checked against this list
        ''' anywhere in this class.
        ''' </summary>
        Public Function GetAvailableJobStatusMethods(ByVal Authentication As braraVio.Web.CCAPI.Credential) As braraVio.Web.CCAPI.GetAvailableJobStatusMethods_Response
            Dim inValue As braraVio.Web.CCAPI.GetAvailableJobStatusMethodsRequest = New braraVio.Web.CCAPI.GetAvailableJobStatusMethodsRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetAvailableJobStatusMethodsRequestBody()
            inValue.Body.Authentication = Authentication
            Dim retVal As braraVio.Web.CCAPI.GetAvailableJobStatusMethodsResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetAvailableJobStatusMethods(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ApproveJob(ByVal request As braraVio.Web.CCAPI.ApproveJobRequest) As braraVio.Web.CCAPI.ApproveJobResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.ApproveJob
            Return MyBase.Channel.ApproveJob(request)
        End Function
        
        ''' <summary>
        ''' VB identifiers ignore case, so jobId here and JobId in other wrappers are
        ''' interchangeable in named-argument calls. What goes on the wire is set by the Body
        ''' property assigned below, not by this parameter name.
        ''' </summary>
        Public Function ApproveJob(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal jobId As String) As braraVio.Web.CCAPI.ApproveJob_Response
            Dim inValue As braraVio.Web.CCAPI.ApproveJobRequest = New braraVio.Web.CCAPI.ApproveJobRequest()
            inValue.Body = New braraVio.Web.CCAPI.ApproveJobRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.jobId = jobId
            Dim retVal As braraVio.Web.CCAPI.ApproveJobResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).ApproveJob(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CancelJob(ByVal request As braraVio.Web.CCAPI.CancelJobRequest) As braraVio.Web.CCAPI.CancelJobResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.CancelJob
            Return MyBase.Channel.CancelJob(request)
        End Function
        
        ''' <summary>
        ''' JobId is sent unchecked. CancelJob and CancelScheduledJob take the same kind of id but
        ''' are separate operations, so choosing the overload decides which operation the service is
        ''' asked to run.
        ''' </summary>
        Public Function CancelJob(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal JobId As String) As braraVio.Web.CCAPI.CancelJob_Response
            Dim inValue As braraVio.Web.CCAPI.CancelJobRequest = New braraVio.Web.CCAPI.CancelJobRequest()
            inValue.Body = New braraVio.Web.CCAPI.CancelJobRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.JobId = JobId
            Dim retVal As braraVio.Web.CCAPI.CancelJobResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).CancelJob(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CheckRecipientForDelivery(ByVal request As braraVio.Web.CCAPI.CheckRecipientForDeliveryRequest) As braraVio.Web.CCAPI.CheckRecipientForDeliveryResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.CheckRecipientForDelivery
            Return MyBase.Channel.CheckRecipientForDelivery(request)
        End Function
        
        ''' <summary>
        ''' Recipient is sent as the caller built it. No field is filled in or validated here.
        ''' </summary>
        Public Function CheckRecipientForDelivery(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal Recipient As braraVio.Web.CCAPI.Recipient) As braraVio.Web.CCAPI.CheckRecipientForDelivery_Response
            Dim inValue As braraVio.Web.CCAPI.CheckRecipientForDeliveryRequest = New braraVio.Web.CCAPI.CheckRecipientForDeliveryRequest()
            inValue.Body = New braraVio.Web.CCAPI.CheckRecipientForDeliveryRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.Recipient = Recipient
            Dim retVal As braraVio.Web.CCAPI.CheckRecipientForDeliveryResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).CheckRecipientForDelivery(inValue)
            Return retVal.Body.Response
        End Function
        
        ''' <summary>
        ''' Prefixed for the same reason as CCAPI_BriefManagerSoap_GetConsolidatedConsignments.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CCAPI_BriefManagerSoap_GetJobsToApprove(ByVal request As braraVio.Web.CCAPI.GetJobsToApproveRequest) As braraVio.Web.CCAPI.GetJobsToApproveResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetJobsToApprove
            Return MyBase.Channel.GetJobsToApprove(request)
        End Function
        
        ''' <summary>
        ''' Sends only the credential. The result shares GetJobs_Response with GetJobs and
        ''' GetJobsByReferenceId.
        ''' </summary>
        Public Function GetJobsToApprove(ByVal Authentication As braraVio.Web.CCAPI.Credential) As braraVio.Web.CCAPI.GetJobs_Response
            Dim inValue As braraVio.Web.CCAPI.GetJobsToApproveRequest = New braraVio.Web.CCAPI.GetJobsToApproveRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetJobsToApproveRequestBody()
            inValue.Body.Authentication = Authentication
            Dim retVal As braraVio.Web.CCAPI.GetJobsToApproveResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetJobsToApprove(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CancelScheduledJob(ByVal request As braraVio.Web.CCAPI.CancelScheduledJobRequest) As braraVio.Web.CCAPI.CancelScheduledJobResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.CancelScheduledJob
            Return MyBase.Channel.CancelScheduledJob(request)
        End Function
        
        ''' <summary>
        ''' Same argument shape as CancelJob, but a separate operation with its own response type,
        ''' CancelScheduledJob_Response.
        ''' </summary>
        Public Function CancelScheduledJob(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal jobId As String) As braraVio.Web.CCAPI.CancelScheduledJob_Response
            Dim inValue As braraVio.Web.CCAPI.CancelScheduledJobRequest = New braraVio.Web.CCAPI.CancelScheduledJobRequest()
            inValue.Body = New braraVio.Web.CCAPI.CancelScheduledJobRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.jobId = jobId
            Dim retVal As braraVio.Web.CCAPI.CancelScheduledJobResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).CancelScheduledJob(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CountProcessedJob(ByVal request As braraVio.Web.CCAPI.CountProcessedJobRequest) As braraVio.Web.CCAPI.CountProcessedJobResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.CountProcessedJob
            Return MyBase.Channel.CountProcessedJob(request)
        End Function
        
        ''' <summary>
        ''' jobId is sent as given. Its lowercase spelling is harmless in named arguments because VB
        ''' ignores case.
        ''' </summary>
        Public Function CountProcessedJob(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal jobId As String) As braraVio.Web.CCAPI.CountProcessedJob_Response
            Dim inValue As braraVio.Web.CCAPI.CountProcessedJobRequest = New braraVio.Web.CCAPI.CountProcessedJobRequest()
            inValue.Body = New braraVio.Web.CCAPI.CountProcessedJobRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.jobId = jobId
            Dim retVal As braraVio.Web.CCAPI.CountProcessedJobResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).CountProcessedJob(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function DeleteJob(ByVal request As braraVio.Web.CCAPI.DeleteJobRequest) As braraVio.Web.CCAPI.DeleteJobResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.DeleteJob
            Return MyBase.Channel.DeleteJob(request)
        End Function
        
        ''' <summary>
        ''' This class never retries a call. If DeleteJob times out, the client cannot tell whether
        ''' the job was deleted, and repeating the call sends a second request.
        ''' </summary>
        Public Function DeleteJob(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal jobId As String) As braraVio.Web.CCAPI.DeleteJob_Response
            Dim inValue As braraVio.Web.CCAPI.DeleteJobRequest = New braraVio.Web.CCAPI.DeleteJobRequest()
            inValue.Body = New braraVio.Web.CCAPI.DeleteJobRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.jobId = jobId
            Dim retVal As braraVio.Web.CCAPI.DeleteJobResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).DeleteJob(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function IsJobProcessing(ByVal request As braraVio.Web.CCAPI.IsJobProcessingRequest) As braraVio.Web.CCAPI.IsJobProcessingResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.IsJobProcessing
            Return MyBase.Channel.IsJobProcessing(request)
        End Function
        
        ''' <summary>
        ''' Each call is a separate request. Polling this in a loop sends one message per pass, and
        ''' the client adds no delay or limit between passes.
        ''' </summary>
        Public Function IsJobProcessing(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal jobId As String) As braraVio.Web.CCAPI.IsJobProcessing_Response
            Dim inValue As braraVio.Web.CCAPI.IsJobProcessingRequest = New braraVio.Web.CCAPI.IsJobProcessingRequest()
            inValue.Body = New braraVio.Web.CCAPI.IsJobProcessingRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.jobId = jobId
            Dim retVal As braraVio.Web.CCAPI.IsJobProcessingResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).IsJobProcessing(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CCAPI_BriefManagerSoap_GetPriceList(ByVal request As braraVio.Web.CCAPI.GetPriceListRequest) As braraVio.Web.CCAPI.GetPriceListResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetPriceList
            Return MyBase.Channel.GetPriceList(request)
        End Function
        
        ''' <summary>
        ''' Another credential-only lookup. A price list that comes back larger than the binding's
        ''' receive quota fails as described for GetAttachment.
        ''' </summary>
        Public Function GetPriceList(ByVal Authentication As braraVio.Web.CCAPI.Credential) As braraVio.Web.CCAPI.GetPriceList_Response
            Dim inValue As braraVio.Web.CCAPI.GetPriceListRequest = New braraVio.Web.CCAPI.GetPriceListRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetPriceListRequestBody()
            inValue.Body.Authentication = Authentication
            Dim retVal As braraVio.Web.CCAPI.GetPriceListResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetPriceList(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function AddPreset(ByVal request As braraVio.Web.CCAPI.AddPresetRequest) As braraVio.Web.CCAPI.AddPresetResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.AddPreset
            Return MyBase.Channel.AddPreset(request)
        End Function
        
        ''' <summary>
        ''' AddPreset and UpdatePreset take the same Preset type. The proxy sends it as given,
        ''' without filling or checking any field.
        ''' </summary>
        Public Function AddPreset(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal Preset As braraVio.Web.CCAPI.Preset) As braraVio.Web.CCAPI.AddPreset_Response
            Dim inValue As braraVio.Web.CCAPI.AddPresetRequest = New braraVio.Web.CCAPI.AddPresetRequest()
            inValue.Body = New braraVio.Web.CCAPI.AddPresetRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.Preset = Preset
            Dim retVal As braraVio.Web.CCAPI.AddPresetResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).AddPreset(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function DeletePreset(ByVal request As braraVio.Web.CCAPI.DeletePresetRequest) As braraVio.Web.CCAPI.DeletePresetResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.DeletePreset
            Return MyBase.Channel.DeletePreset(request)
        End Function
        
        ''' <summary>
        ''' DeletePreset and GetPresetById take the same PresetId string. Nothing here checks that
        ''' the id exists before the delete is sent.
        ''' </summary>
        Public Function DeletePreset(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal PresetId As String) As braraVio.Web.CCAPI.DeletePreset_Response
            Dim inValue As braraVio.Web.CCAPI.DeletePresetRequest = New braraVio.Web.CCAPI.DeletePresetRequest()
            inValue.Body = New braraVio.Web.CCAPI.DeletePresetRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.PresetId = PresetId
            Dim retVal As braraVio.Web.CCAPI.DeletePresetResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).DeletePreset(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CCAPI_BriefManagerSoap_GetPresets(ByVal request As braraVio.Web.CCAPI.GetPresetsRequest) As braraVio.Web.CCAPI.GetPresetsResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetPresets
            Return MyBase.Channel.GetPresets(request)
        End Function
        
        ''' <summary>
        ''' Returns every preset the service lists for the credential. To read a single preset, use
        ''' GetPresetById with its id.
        ''' </summary>
        Public Function GetPresets(ByVal Authentication As braraVio.Web.CCAPI.Credential) As braraVio.Web.CCAPI.GetPresets_Response
            Dim inValue As braraVio.Web.CCAPI.GetPresetsRequest = New braraVio.Web.CCAPI.GetPresetsRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetPresetsRequestBody()
            inValue.Body.Authentication = Authentication
            Dim retVal As braraVio.Web.CCAPI.GetPresetsResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetPresets(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UpdatePreset(ByVal request As braraVio.Web.CCAPI.UpdatePresetRequest) As braraVio.Web.CCAPI.UpdatePresetResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.UpdatePreset
            Return MyBase.Channel.UpdatePreset(request)
        End Function
        
        ''' <summary>
        ''' The whole Preset object goes into the request. This class has no way to send only the
        ''' fields that changed.
        ''' </summary>
        Public Function UpdatePreset(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal Preset As braraVio.Web.CCAPI.Preset) As braraVio.Web.CCAPI.UpdatePreset_Response
            Dim inValue As braraVio.Web.CCAPI.UpdatePresetRequest = New braraVio.Web.CCAPI.UpdatePresetRequest()
            inValue.Body = New braraVio.Web.CCAPI.UpdatePresetRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.Preset = Preset
            Dim retVal As braraVio.Web.CCAPI.UpdatePresetResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).UpdatePreset(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetPresetById(ByVal request As braraVio.Web.CCAPI.GetPresetByIdRequest) As braraVio.Web.CCAPI.GetPresetByIdResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetPresetById
            Return MyBase.Channel.GetPresetById(request)
        End Function
        
        ''' <summary>
        ''' PresetId goes out unchanged, with no trimming or format check.
        ''' </summary>
        Public Function GetPresetById(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal PresetId As String) As braraVio.Web.CCAPI.GetPresetById_Response
            Dim inValue As braraVio.Web.CCAPI.GetPresetByIdRequest = New braraVio.Web.CCAPI.GetPresetByIdRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetPresetByIdRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.PresetId = PresetId
            Dim retVal As braraVio.Web.CCAPI.GetPresetByIdResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetPresetById(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetInvoiceByInvoiceNumber(ByVal request As braraVio.Web.CCAPI.GetInvoiceByInvoiceNumberRequest) As braraVio.Web.CCAPI.GetInvoiceByInvoiceNumberResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetInvoiceByInvoiceNumber
            Return MyBase.Channel.GetInvoiceByInvoiceNumber(request)
        End Function
        
        ''' <summary>
        ''' Returns GetInvoice_Response, the same type as GetInvoiceByJobId, so one handler serves
        ''' both lookups.
        ''' </summary>
        Public Function GetInvoiceByInvoiceNumber(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal InvoiceNumber As String) As braraVio.Web.CCAPI.GetInvoice_Response
            Dim inValue As braraVio.Web.CCAPI.GetInvoiceByInvoiceNumberRequest = New braraVio.Web.CCAPI.GetInvoiceByInvoiceNumberRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetInvoiceByInvoiceNumberRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.InvoiceNumber = InvoiceNumber
            Dim retVal As braraVio.Web.CCAPI.GetInvoiceByInvoiceNumberResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetInvoiceByInvoiceNumber(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetInvoiceByJobId(ByVal request As braraVio.Web.CCAPI.GetInvoiceByJobIdRequest) As braraVio.Web.CCAPI.GetInvoiceByJobIdResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetInvoiceByJobId
            Return MyBase.Channel.GetInvoiceByJobId(request)
        End Function
        
        ''' <summary>
        ''' Shares GetInvoice_Response with GetInvoiceByInvoiceNumber.
        ''' </summary>
        Public Function GetInvoiceByJobId(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal JobId As String) As braraVio.Web.CCAPI.GetInvoice_Response
            ' JobId here is the same kind of id that the job calls take. Either lookup returns
            ' GetInvoice_Response.
            Dim inValue As braraVio.Web.CCAPI.GetInvoiceByJobIdRequest = New braraVio.Web.CCAPI.GetInvoiceByJobIdRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetInvoiceByJobIdRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.JobId = JobId
            Dim retVal As braraVio.Web.CCAPI.GetInvoiceByJobIdResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetInvoiceByJobId(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetInvoices(ByVal request As braraVio.Web.CCAPI.GetInvoicesRequest) As braraVio.Web.CCAPI.GetInvoicesResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetInvoices
            Return MyBase.Channel.GetInvoices(request)
        End Function
        
        ''' <summary>
        ''' startDate and endDate are non-nullable Date values, so both are always sent. Nothing
        ''' here checks their order, and Nothing becomes Date.MinValue.
        ''' </summary>
        Public Function GetInvoices(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal startDate As Date, ByVal endDate As Date) As braraVio.Web.CCAPI.GetInvoices_Response
            Dim inValue As braraVio.Web.CCAPI.GetInvoicesRequest = New braraVio.Web.CCAPI.GetInvoicesRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetInvoicesRequestBody()
            inValue.Body.Authentication = Authentication
            ' These parameters start in lowercase, while GetNotifications and GetJobs use
            ' StartDate. VB ignores case, so named arguments work with either spelling.
            inValue.Body.startDate = startDate
            inValue.Body.endDate = endDate
            Dim retVal As braraVio.Web.CCAPI.GetInvoicesResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetInvoices(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetSignedFiles(ByVal request As braraVio.Web.CCAPI.GetSignedFilesRequest) As braraVio.Web.CCAPI.GetSignedFilesResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.GetSignedFiles
            Return MyBase.Channel.GetSignedFiles(request)
        End Function
        
        ''' <summary>
        ''' Compressed is always sent, False included.
        ''' </summary>
        Public Function GetSignedFiles(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal JobId As String, ByVal Compressed As Boolean) As braraVio.Web.CCAPI.GetSignedFiles_Response
            Dim inValue As braraVio.Web.CCAPI.GetSignedFilesRequest = New braraVio.Web.CCAPI.GetSignedFilesRequest()
            inValue.Body = New braraVio.Web.CCAPI.GetSignedFilesRequestBody()
            inValue.Body.Authentication = Authentication
            ' JobId is sent unchecked, as it is in GetJobStatus and CancelJob.
            inValue.Body.JobId = JobId
            inValue.Body.Compressed = Compressed
            Dim retVal As braraVio.Web.CCAPI.GetSignedFilesResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).GetSignedFiles(inValue)
            Return retVal.Body.Response
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function DisableConsolidatedConsignment(ByVal request As braraVio.Web.CCAPI.DisableConsolidatedConsignmentRequest) As braraVio.Web.CCAPI.DisableConsolidatedConsignmentResponse Implements braraVio.Web.CCAPI.BriefManagerSoap.DisableConsolidatedConsignment
            Return MyBase.Channel.DisableConsolidatedConsignment(request)
        End Function
        
        ''' <summary>
        ''' Takes the same ConsolidatedConsignmentId string as EnableConsolidatedConsignment but
        ''' returns its own response type.
        ''' </summary>
        Public Function DisableConsolidatedConsignment(ByVal Authentication As braraVio.Web.CCAPI.Credential, ByVal ConsolidatedConsignmentId As String) As braraVio.Web.CCAPI.DisableConsolidatedConsignment_Response
            ' Enable and Disable are separate operations. The client keeps no consignment state,
            ' so calling one has no effect on what this class sends for the other.
            Dim inValue As braraVio.Web.CCAPI.DisableConsolidatedConsignmentRequest = New braraVio.Web.CCAPI.DisableConsolidatedConsignmentRequest()
            inValue.Body = New braraVio.Web.CCAPI.DisableConsolidatedConsignmentRequestBody()
            inValue.Body.Authentication = Authentication
            inValue.Body.ConsolidatedConsignmentId = ConsolidatedConsignmentId
            Dim retVal As braraVio.Web.CCAPI.DisableConsolidatedConsignmentResponse = CType(Me,braraVio.Web.CCAPI.BriefManagerSoap).DisableConsolidatedConsignment(inValue)
            Return retVal.Body.Response
        End Function
    End Class
    
End Namespace
