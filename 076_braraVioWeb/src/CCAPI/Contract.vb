' The service contract and the message contracts of the Confidence Center API that the generated
' client (BriefManagerSoapClient) names and that the service reference lacks: one request and one
' response message per operation, each wrapping its body in the service's namespace; a request body
' holds the operation's parameters, a response body its reply. Replies that the site never reads
' are kept as their bare types.
Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace braraVio.Web.CCAPI

    ''' <summary>
    ''' Namespace sets the XML namespace of the contract's messages, and it must match the namespace
    ''' in the message and data contracts below. ConfigurationName "CCAPI.BriefManagerSoap" is the
    ''' name an endpoint's contract setting in the config file must use for WCF to bind it to this
    ''' interface. Each operation takes one request message object and returns one response message
    ''' object. WCF therefore shapes the SOAP envelope from those message contracts, not from
    ''' parameter lists.
    ''' </summary>
    <ServiceContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", ConfigurationName:="CCAPI.BriefManagerSoap")>
    Public Interface BriefManagerSoap

        ''' <summary>
        ''' Action is the SOAP action header sent with the request, built from the service namespace
        ''' plus the operation name. ReplyAction "*" lets the client accept the reply whatever
        ''' action header it carries. The request body carries Authentication and
        ''' ConsolidatedConsignmentId, and the reply is read into
        ''' EnableConsolidatedConsignment_Response.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/EnableConsolidatedConsignment", ReplyAction:="*")>
        Function EnableConsolidatedConsignment(ByVal request As EnableConsolidatedConsignmentRequest) As EnableConsolidatedConsignmentResponse

        ''' <summary>
        ''' Only the credentials go out. The reply's element is read into
        ''' GetConsolidatedConsignments_Response.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetConsolidatedConsignments", ReplyAction:="*")>
        Function GetConsolidatedConsignments(ByVal request As GetConsolidatedConsignmentsRequest) As GetConsolidatedConsignmentsResponse

        ''' <summary>
        ''' Besides the credentials, the request sends StartDate and Open. Because defaults are not
        ''' emitted, Open = False and an unset StartDate are left out of the XML entirely.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetNotifications", ReplyAction:="*")>
        Function GetNotifications(ByVal request As GetNotificationsRequest) As GetNotificationsResponse

        ''' <summary>
        ''' Credentials only. The reply lands in GetSignature_Response.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetSignature", ReplyAction:="*")>
        Function GetSignature(ByVal request As GetSignatureRequest) As GetSignatureResponse

        ''' <summary>
        ''' GroupId is sent beside the credentials, and a GroupId of Nothing is omitted from the
        ''' request.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetSignatures", ReplyAction:="*")>
        Function GetSignatures(ByVal request As GetSignaturesRequest) As GetSignaturesResponse

        ''' <summary>
        ''' Credentials only. The reply type is GetAllowedFaxCountries_Response.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetAllowedFaxCountries", ReplyAction:="*")>
        Function GetAllowedFaxCountries(ByVal request As GetAllowedFaxCountriesRequest) As GetAllowedFaxCountriesResponse

        ''' <summary>
        ''' Credentials only. The reply type is GetAllowedSmsCountriesAndCodes_Response.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetAllowedSmsCountriesAndCodes", ReplyAction:="*")>
        Function GetAllowedSmsCountriesAndCodes(ByVal request As GetAllowedSmsCountriesAndCodesRequest) As GetAllowedSmsCountriesAndCodesResponse

        ''' <summary>
        ''' The Credential is sent alone, and the reply is read into CheckAuth_Response.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/CheckAuth", ReplyAction:="*")>
        Function CheckAuth(ByVal request As CheckAuthRequest) As CheckAuthResponse

        ''' <summary>
        ''' Sends Authentication and Options with no file part. The reply is CreateSms_Response.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/CreateSms", ReplyAction:="*")>
        Function CreateSms(ByVal request As CreateSmsRequest) As CreateSmsResponse

        ''' <summary>
        ''' Sends Authentication, Options and one File, in that element order.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/CreateJob", ReplyAction:="*")>
        Function CreateJob(ByVal request As CreateJobRequest) As CreateJobResponse

        ''' <summary>
        ''' Same parts as CreateJob plus Recipients, a byte array that the DataContractSerializer
        ''' writes as base64 text.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/CreateAdvertisingJob", ReplyAction:="*")>
        Function CreateAdvertisingJob(ByVal request As CreateAdvertisingJobRequest) As CreateAdvertisingJobResponse

        ''' <summary>
        ''' Sends an array of File items in Files in place of the single File.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/CreateBatchJob", ReplyAction:="*")>
        Function CreateBatchJob(ByVal request As CreateBatchJobRequest) As CreateBatchJobResponse

        ''' <summary>
        ''' Sends JobId. The reply type is spelled GetJobstatus_Response and is used as it stands.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetJobStatus", ReplyAction:="*")>
        Function GetJobStatus(ByVal request As GetJobStatusRequest) As GetJobStatusResponse

        ''' <summary>
        ''' Sends ClientTransactionId with the credentials.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetJobIdFromClientTransactionId", ReplyAction:="*")>
        Function GetJobIdFromClientTransactionId(ByVal request As GetJobIdFromClientTransactionIdRequest) As GetJobIdFromClientTransactionIdResponse

        ''' <summary>
        ''' The Action string, not the method name, is what goes in the header, so renaming the
        ''' method leaves the wire unchanged.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/PreviewDocumentFirstPage", ReplyAction:="*")>
        Function PreviewDocumentFirstPage(ByVal request As PreviewDocumentFirstPageRequest) As PreviewDocumentFirstPageResponse

        ''' <summary>
        ''' Follows the same Action pattern: service namespace plus the operation name.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/PreviewDocumentRecipient", ReplyAction:="*")>
        Function PreviewDocumentRecipient(ByVal request As PreviewDocumentRecipientRequest) As PreviewDocumentRecipientResponse

        ''' <summary>
        ''' The Action must match the service's exactly, including case, or the service cannot
        ''' dispatch the request.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetDocumentRecipient", ReplyAction:="*")>
        Function GetDocumentRecipient(ByVal request As GetDocumentRecipientRequest) As GetDocumentRecipientResponse

        ''' <summary>
        ''' Follows the same pattern with ReplyAction "*", so the reply is accepted without checking
        ''' its action header.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/CalculateAdvertisingJob", ReplyAction:="*")>
        Function CalculateAdvertisingJob(ByVal request As CalculateAdvertisingJobRequest) As CalculateAdvertisingJobResponse

        ''' <summary>
        ''' Same Action pattern as the other operations.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/CalculateAdvertisingJobInput", ReplyAction:="*")>
        Function CalculateAdvertisingJobInput(ByVal request As CalculateAdvertisingJobInputRequest) As CalculateAdvertisingJobInputResponse

        ''' <summary>
        ''' Same Action pattern. The price operations differ only in their Action and message types.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/CalculatePrice", ReplyAction:="*")>
        Function CalculatePrice(ByVal request As CalculatePriceRequest) As CalculatePriceResponse

        ''' <summary>
        ''' Same Action pattern as CalculatePrice, with its own request and reply messages.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/CalculatePriceShort", ReplyAction:="*")>
        Function CalculatePriceShort(ByVal request As CalculatePriceShortRequest) As CalculatePriceShortResponse

        ''' <summary>
        ''' The reply is read into CalculatePriceInput_Response.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/CalculatePriceInput", ReplyAction:="*")>
        Function CalculatePriceInput(ByVal request As CalculatePriceInputRequest) As CalculatePriceInputResponse

        ''' <summary>
        ''' Credentials only. The reply type is GetContingent_Response.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetContingent", ReplyAction:="*")>
        Function GetContingent(ByVal request As GetContingentRequest) As GetContingentResponse

        ''' <summary>
        ''' Credentials only. The reply type is GetAvailableEnvelopingMethods_Response.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetAvailableEnvelopingMethods", ReplyAction:="*")>
        Function GetAvailableEnvelopingMethods(ByVal request As GetAvailableEnvelopingMethodsRequest) As GetAvailableEnvelopingMethodsResponse

        ''' <summary>
        ''' The request and reply element names use the spelling "Methodes", while the reply type is
        ''' GetAvailablePaperMethods_Response. The element names, not the class names, must match
        ''' the service.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetAvailablePaperMethodes", ReplyAction:="*")>
        Function GetAvailablePaperMethodes(ByVal request As GetAvailablePaperMethodesRequest) As GetAvailablePaperMethodesResponse

        ''' <summary>
        ''' Credentials only. The reply type is GetAvailableConvertMethods_Response.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetAvailableConvertMethods", ReplyAction:="*")>
        Function GetAvailableConvertMethods(ByVal request As GetAvailableConvertMethodsRequest) As GetAvailableConvertMethodsResponse

        ''' <summary>
        ''' Credentials only. The reply type GetSupportedFileFormats_Response has no members, so
        ''' nothing of the reply's content is kept.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetSupportedFileFormats", ReplyAction:="*")>
        Function GetSupportedFileFormats(ByVal request As GetSupportedFileFormatsRequest) As GetSupportedFileFormatsResponse

        ''' <summary>
        ''' Credentials only. The reply type GetAvailableDeliverByMethods_Response has no members
        ''' either.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetAvailableDeliverByMethods", ReplyAction:="*")>
        Function GetAvailableDeliverByMethods(ByVal request As GetAvailableDeliverByMethodsRequest) As GetAvailableDeliverByMethodsResponse

        ''' <summary>
        ''' Sends GroupId. The reply type GetAttachments_Response has no members.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetAttachments", ReplyAction:="*")>
        Function GetAttachments(ByVal request As GetAttachmentsRequest) As GetAttachmentsResponse

        ''' <summary>
        ''' Credentials only. The reply type GetUserGroups_Response has no members.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetUserGroups", ReplyAction:="*")>
        Function GetUserGroups(ByVal request As GetUserGroupsRequest) As GetUserGroupsResponse

        ''' <summary>
        ''' Sends GroupId. The reply type GetUsersInGroup_Response has no members.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetUsersInGroup", ReplyAction:="*")>
        Function GetUsersInGroup(ByVal request As GetUsersInGroupRequest) As GetUsersInGroupResponse

        ''' <summary>
        ''' Sends GroupId. The reply type GetCostObjects_Response has no members.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetCostObjects", ReplyAction:="*")>
        Function GetCostObjects(ByVal request As GetCostObjectsRequest) As GetCostObjectsResponse

        ''' <summary>
        ''' Sends AttachmentId and FirstPageOnly. A FirstPageOnly of False is not emitted, so the
        ''' service receives no element at all for it.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetAttachmentPreview", ReplyAction:="*")>
        Function GetAttachmentPreview(ByVal request As GetAttachmentPreviewRequest) As GetAttachmentPreviewResponse

        ''' <summary>
        ''' Sends Options and File plus PageMark and PageCount. A PageCount of 0 is left out of the
        ''' XML.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/CreateCircularJob", ReplyAction:="*")>
        Function CreateCircularJob(ByVal request As CreateCircularJobRequest) As CreateCircularJobResponse

        ''' <summary>
        ''' Sends Options and File plus RecipientsCSV, raw bytes that travel as base64 text.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/CreateSerialJob", ReplyAction:="*")>
        Function CreateSerialJob(ByVal request As CreateSerialJobRequest) As CreateSerialJobResponse

        ''' <summary>
        ''' Sends AttachmentId with the credentials.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetAttachment", ReplyAction:="*")>
        Function GetAttachment(ByVal request As GetAttachmentRequest) As GetAttachmentResponse

        ''' <summary>
        ''' The element names use "Methodes", while the reply type is
        ''' GetAvailableAttachmentMethods_Response.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetAvailableAttachmentMethodes", ReplyAction:="*")>
        Function GetAvailableAttachmentMethodes(ByVal request As GetAvailableAttachmentMethodesRequest) As GetAvailableAttachmentMethodesResponse

        ''' <summary>
        ''' Sends Status, StartDate and EndDate. A Status of 0 and unset dates are omitted.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetJobsList", ReplyAction:="*")>
        Function GetJobsList(ByVal request As GetJobsListRequest) As GetJobsListResponse

        ''' <summary>
        ''' Sends the same four fields as GetJobsList. Only the element names and the reply type
        ''' differ.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetJobs", ReplyAction:="*")>
        Function GetJobs(ByVal request As GetJobsRequest) As GetJobsResponse

        ''' <summary>
        ''' Sends ReferenceId. The reply shares GetJobs_Response with GetJobs, so both replies are
        ''' read the same way.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetJobsByReferenceId", ReplyAction:="*")>
        Function GetJobsByReferenceId(ByVal request As GetJobsByReferenceIdRequest) As GetJobsByReferenceIdResponse

        ''' <summary>
        ''' Credentials only. The reply is read through GetAvailableJobStatusMethodsResponse.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetAvailableJobStatusMethods", ReplyAction:="*")>
        Function GetAvailableJobStatusMethods(ByVal request As GetAvailableJobStatusMethodsRequest) As GetAvailableJobStatusMethodsResponse

        ''' <summary>
        ''' Same Action pattern. The header must match the service's exactly.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/ApproveJob", ReplyAction:="*")>
        Function ApproveJob(ByVal request As ApproveJobRequest) As ApproveJobResponse

        ''' <summary>
        ''' Same Action pattern as ApproveJob.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/CancelJob", ReplyAction:="*")>
        Function CancelJob(ByVal request As CancelJobRequest) As CancelJobResponse

        ''' <summary>
        ''' Same Action pattern, with ReplyAction "*".
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/CheckRecipientForDelivery", ReplyAction:="*")>
        Function CheckRecipientForDelivery(ByVal request As CheckRecipientForDeliveryRequest) As CheckRecipientForDeliveryResponse

        ''' <summary>
        ''' The reply is read through GetJobsToApproveResponse into its body.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetJobsToApprove", ReplyAction:="*")>
        Function GetJobsToApprove(ByVal request As GetJobsToApproveRequest) As GetJobsToApproveResponse

        ''' <summary>
        ''' The request is sent as CancelScheduledJobRequest.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/CancelScheduledJob", ReplyAction:="*")>
        Function CancelScheduledJob(ByVal request As CancelScheduledJobRequest) As CancelScheduledJobResponse

        ''' <summary>
        ''' Same Action pattern as the other job operations.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/CountProcessedJob", ReplyAction:="*")>
        Function CountProcessedJob(ByVal request As CountProcessedJobRequest) As CountProcessedJobResponse

        ''' <summary>
        ''' The request and the reply both go through unwrapped message contracts.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/DeleteJob", ReplyAction:="*")>
        Function DeleteJob(ByVal request As DeleteJobRequest) As DeleteJobResponse

        ''' <summary>
        ''' The request is sent as IsJobProcessingRequest.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/IsJobProcessing", ReplyAction:="*")>
        Function IsJobProcessing(ByVal request As IsJobProcessingRequest) As IsJobProcessingResponse

        ''' <summary>
        ''' The reply is read through GetPriceListResponse.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetPriceList", ReplyAction:="*")>
        Function GetPriceList(ByVal request As GetPriceListRequest) As GetPriceListResponse

        ''' <summary>
        ''' The reply's body class holds AddPreset_Response.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/AddPreset", ReplyAction:="*")>
        Function AddPreset(ByVal request As AddPresetRequest) As AddPresetResponse

        ''' <summary>
        ''' Sends PresetId. A PresetId of Nothing is not emitted.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/DeletePreset", ReplyAction:="*")>
        Function DeletePreset(ByVal request As DeletePresetRequest) As DeletePresetResponse

        ''' <summary>
        ''' Credentials only. The reply type is GetPresets_Response.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetPresets", ReplyAction:="*")>
        Function GetPresets(ByVal request As GetPresetsRequest) As GetPresetsResponse

        ''' <summary>
        ''' Sends a whole Preset object, serialized by its own data contract.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/UpdatePreset", ReplyAction:="*")>
        Function UpdatePreset(ByVal request As UpdatePresetRequest) As UpdatePresetResponse

        ''' <summary>
        ''' Sends PresetId. The reply type is GetPresetById_Response.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetPresetById", ReplyAction:="*")>
        Function GetPresetById(ByVal request As GetPresetByIdRequest) As GetPresetByIdResponse

        ''' <summary>
        ''' Sends InvoiceNumber. The reply type GetInvoice_Response is shared with
        ''' GetInvoiceByJobId.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetInvoiceByInvoiceNumber", ReplyAction:="*")>
        Function GetInvoiceByInvoiceNumber(ByVal request As GetInvoiceByInvoiceNumberRequest) As GetInvoiceByInvoiceNumberResponse

        ''' <summary>
        ''' Sends JobId. The reply uses the same GetInvoice_Response as the lookup by number.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetInvoiceByJobId", ReplyAction:="*")>
        Function GetInvoiceByJobId(ByVal request As GetInvoiceByJobIdRequest) As GetInvoiceByJobIdResponse

        ''' <summary>
        ''' Sends startDate and endDate, whose element names are written in lower case, unlike the
        ''' StartDate and EndDate fields elsewhere.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetInvoices", ReplyAction:="*")>
        Function GetInvoices(ByVal request As GetInvoicesRequest) As GetInvoicesResponse

        ''' <summary>
        ''' Sends JobId and Compressed. Compressed = False is omitted, and the reply type
        ''' GetSignedFiles_Response has no members.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/GetSignedFiles", ReplyAction:="*")>
        Function GetSignedFiles(ByVal request As GetSignedFilesRequest) As GetSignedFilesResponse

        ''' <summary>
        ''' The counterpart to EnableConsolidatedConsignment, sending the same two fields.
        ''' </summary>
        <OperationContract(Action:="https://api.confidence-center.de/hybrid/1.0.1/DisableConsolidatedConsignment", ReplyAction:="*")>
        Function DisableConsolidatedConsignment(ByVal request As DisableConsolidatedConsignmentRequest) As DisableConsolidatedConsignmentResponse
    End Interface

    ''' <summary>
    ''' Name and Namespace give the enum's XML type. Values travel as member names in text: Finished
    ''' is written and read as "Finished", not as its ordinal 3. A reply holding a name not listed
    ''' here makes deserialization fail.
    ''' </summary>
    <DataContract(Name:="JobStatusEnum", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Enum JobStatusEnum
        ''' <summary>
        ''' In a data contract enum, only members marked EnumMember can be serialized, so a new
        ''' status needs its own EnumMember entry. NoJob is 0 in code.
        ''' </summary>
        <EnumMember> NoJob
        ''' <summary>
        ''' Received is 1 in code. On the wire only the name counts, so reordering the members
        ''' changes the numbers in code but not the XML.
        ''' </summary>
        <EnumMember> Received
        <EnumMember> Pending
        <EnumMember> Finished
        <EnumMember> Failed
        ''' <summary>
        ''' Failed is 4 and Cancelled is 5 in code. Both are sent as their names.
        ''' </summary>
        <EnumMember> Cancelled
        <EnumMember> Approved
        <EnumMember> Waiting
        <EnumMember> Deleted
        ''' <summary>
        ''' ConvertedToSingleJob is the last member, 9 in code. Members added after it keep the
        ''' existing numbers.
        ''' </summary>
        <EnumMember> ConvertedToSingleJob
    End Enum

    ''' <summary>
    ''' IsWrapped False writes the body members straight into the SOAP body with no element for this
    ''' class. The body member below therefore becomes the body's single top element.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class EnableConsolidatedConsignmentRequest
        ''' <summary>
        ''' The element is named after the operation, in the service namespace, and holds the
        ''' request body's fields. Order 0 puts it first as the only part.
        ''' </summary>
        <MessageBodyMember(Name:="EnableConsolidatedConsignment", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As EnableConsolidatedConsignmentRequestBody
    End Class

    ''' <summary>
    ''' Serialized by the DataContractSerializer. Fields go out as elements named after them, sorted
    ''' by Order.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class EnableConsolidatedConsignmentRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
        ''' <summary>
        ''' Order 1 places the field after Authentication. An unset Id is left out of the request.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public ConsolidatedConsignmentId As String
    End Class

    ''' <summary>
    ''' Also unwrapped: WCF looks in the reply body for the element named below and reads it into
    ''' Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class EnableConsolidatedConsignmentResponse
        ''' <summary>
        ''' Must match the reply element's name and namespace exactly. The name is the operation
        ''' name plus "Response".
        ''' </summary>
        <MessageBodyMember(Name:="EnableConsolidatedConsignmentResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As EnableConsolidatedConsignmentResponseBody
    End Class

    ''' <summary>
    ''' The service namespace here must match the reply's namespace for the child elements to be
    ''' read.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class EnableConsolidatedConsignmentResponseBody
        ''' <summary>
        ''' When the reply has no Response element in this namespace, the DataContractSerializer
        ''' leaves the field Nothing, so callers check it before use.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As EnableConsolidatedConsignment_Response
    End Class

    ''' <summary>
    ''' Unwrapped, so the GetConsolidatedConsignments element is the body's only top element.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetConsolidatedConsignmentsRequest
        <MessageBodyMember(Name:="GetConsolidatedConsignments", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetConsolidatedConsignmentsRequestBody
    End Class

    ''' <summary>
    ''' Holds only the credentials, so an empty request still carries the Authentication element
    ''' when it is set.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetConsolidatedConsignmentsRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
    End Class

    ''' <summary>
    ''' The reply body element is read into Body by name and namespace.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetConsolidatedConsignmentsResponse
        <MessageBodyMember(Name:="GetConsolidatedConsignmentsResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetConsolidatedConsignmentsResponseBody
    End Class

    ''' <summary>
    ''' Holds the single Response member of the reply.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetConsolidatedConsignmentsResponseBody
        ''' <summary>
        ''' Left as Nothing when the reply carries no matching element.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetConsolidatedConsignments_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is GetNotifications.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetNotificationsRequest
        <MessageBodyMember(Name:="GetNotifications", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetNotificationsRequestBody
    End Class

    ''' <summary>
    ''' The three fields go out in Order: Authentication, then StartDate, then Open.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetNotificationsRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
        ''' <summary>
        ''' An unset Date equals Date.MinValue, its default, so the element is omitted rather than
        ''' sent as the year 1.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public StartDate As Date
        ''' <summary>
        ''' False is the Boolean default and is never emitted, so only Open = True appears in the
        ''' request.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=2)>
        Public Open As Boolean
    End Class

    ''' <summary>
    ''' Reply message whose body element is GetNotificationsResponse.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetNotificationsResponse
        <MessageBodyMember(Name:="GetNotificationsResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetNotificationsResponseBody
    End Class

    ''' <summary>
    ''' Maps the reply element's children.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetNotificationsResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetNotifications_Response
    End Class

    ''' <summary>
    ''' Unwrapped request carrying only the GetSignature element.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetSignatureRequest
        <MessageBodyMember(Name:="GetSignature", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetSignatureRequestBody
    End Class

    ''' <summary>
    ''' The credentials are the only field.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetSignatureRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetSignatureResponse
        <MessageBodyMember(Name:="GetSignatureResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetSignatureResponseBody
    End Class

    ''' <summary>
    ''' Wraps GetSignature_Response.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetSignatureResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetSignature_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is GetSignatures.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetSignaturesRequest
        <MessageBodyMember(Name:="GetSignatures", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetSignaturesRequestBody
    End Class

    ''' <summary>
    ''' GroupId follows Authentication, as its Order of 1 requires.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetSignaturesRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
        ''' <summary>
        ''' A GroupId of Nothing is omitted, so the service receives no group element.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public GroupId As String
    End Class

    ''' <summary>
    ''' The reply element is GetSignaturesResponse.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetSignaturesResponse
        <MessageBodyMember(Name:="GetSignaturesResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetSignaturesResponseBody
    End Class

    ''' <summary>
    ''' Wraps GetSignatures_Response.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetSignaturesResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetSignatures_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is GetAllowedFaxCountries.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetAllowedFaxCountriesRequest
        <MessageBodyMember(Name:="GetAllowedFaxCountries", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetAllowedFaxCountriesRequestBody
    End Class

    ''' <summary>
    ''' The credentials are the only field.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetAllowedFaxCountriesRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetAllowedFaxCountriesResponse
        <MessageBodyMember(Name:="GetAllowedFaxCountriesResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetAllowedFaxCountriesResponseBody
    End Class

    ''' <summary>
    ''' Wraps GetAllowedFaxCountries_Response.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetAllowedFaxCountriesResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetAllowedFaxCountries_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is GetAllowedSmsCountriesAndCodes.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetAllowedSmsCountriesAndCodesRequest
        <MessageBodyMember(Name:="GetAllowedSmsCountriesAndCodes", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetAllowedSmsCountriesAndCodesRequestBody
    End Class

    ''' <summary>
    ''' The credentials are the only field.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetAllowedSmsCountriesAndCodesRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetAllowedSmsCountriesAndCodesResponse
        <MessageBodyMember(Name:="GetAllowedSmsCountriesAndCodesResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetAllowedSmsCountriesAndCodesResponseBody
    End Class

    ''' <summary>
    ''' Wraps GetAllowedSmsCountriesAndCodes_Response.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetAllowedSmsCountriesAndCodesResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetAllowedSmsCountriesAndCodes_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is CheckAuth.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class CheckAuthRequest
        <MessageBodyMember(Name:="CheckAuth", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As CheckAuthRequestBody
    End Class

    ''' <summary>
    ''' Carries only the Credential being checked.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class CheckAuthRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
    End Class

    ''' <summary>
    ''' The reply element is CheckAuthResponse.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class CheckAuthResponse
        <MessageBodyMember(Name:="CheckAuthResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As CheckAuthResponseBody
    End Class

    ''' <summary>
    ''' Wraps CheckAuth_Response.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class CheckAuthResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As CheckAuth_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is CreateSms.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class CreateSmsRequest
        <MessageBodyMember(Name:="CreateSms", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As CreateSmsRequestBody
    End Class

    ''' <summary>
    ''' Credentials first, then Options.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class CreateSmsRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
        ''' <summary>
        ''' The job settings, serialized by the Options data contract. Nothing leaves the element
        ''' out.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public Options As Options
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class CreateSmsResponse
        <MessageBodyMember(Name:="CreateSmsResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As CreateSmsResponseBody
    End Class

    ''' <summary>
    ''' Wraps CreateSms_Response.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class CreateSmsResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As CreateSms_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is CreateJob.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class CreateJobRequest
        <MessageBodyMember(Name:="CreateJob", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As CreateJobRequestBody
    End Class

    ''' <summary>
    ''' Parts go out in the order Authentication, Options, File.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class CreateJobRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public Options As Options
        ''' <summary>
        ''' The document to send, serialized by the File data contract. Order 2 puts it last.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=2)>
        Public File As File
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class CreateJobResponse
        <MessageBodyMember(Name:="CreateJobResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As CreateJobResponseBody
    End Class

    ''' <summary>
    ''' Wraps CreateJob_Response.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class CreateJobResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As CreateJob_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is CreateAdvertisingJob.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class CreateAdvertisingJobRequest
        <MessageBodyMember(Name:="CreateAdvertisingJob", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As CreateAdvertisingJobRequestBody
    End Class

    ''' <summary>
    ''' Same first three parts as CreateJobRequestBody, plus Recipients.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class CreateAdvertisingJobRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public Options As Options
        <DataMember(EmitDefaultValue:=False, Order:=2)>
        Public File As File
        ''' <summary>
        ''' Byte arrays are written as base64 text. A Recipients of Nothing omits the element, while
        ''' an empty array still sends one.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=3)>
        Public Recipients() As Byte
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class CreateAdvertisingJobResponse
        <MessageBodyMember(Name:="CreateAdvertisingJobResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As CreateAdvertisingJobResponseBody
    End Class

    ''' <summary>
    ''' Wraps CreateAdvertisingJob_Response.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class CreateAdvertisingJobResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As CreateAdvertisingJob_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is CreateBatchJob.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class CreateBatchJobRequest
        <MessageBodyMember(Name:="CreateBatchJob", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As CreateBatchJobRequestBody
    End Class

    ''' <summary>
    ''' Credentials and Options, then the file list.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class CreateBatchJobRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public Options As Options
        ''' <summary>
        ''' Each File in the array goes out as its own child element of Files, in array order.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=2)>
        Public Files() As File
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class CreateBatchJobResponse
        <MessageBodyMember(Name:="CreateBatchJobResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As CreateBatchJobResponseBody
    End Class

    ''' <summary>
    ''' Wraps CreateBatchJob_Response.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class CreateBatchJobResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As CreateBatchJob_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is GetJobStatus.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetJobStatusRequest
        <MessageBodyMember(Name:="GetJobStatus", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetJobStatusRequestBody
    End Class

    ''' <summary>
    ''' Credentials, then the job's id.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetJobStatusRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
        ''' <summary>
        ''' A JobId of Nothing is not emitted.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public JobId As String
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetJobStatusResponse
        <MessageBodyMember(Name:="GetJobStatusResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetJobStatusResponseBody
    End Class

    ''' <summary>
    ''' Wraps the reply type as spelled, GetJobstatus_Response.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetJobStatusResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetJobstatus_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is GetJobIdFromClientTransactionId.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetJobIdFromClientTransactionIdRequest
        <MessageBodyMember(Name:="GetJobIdFromClientTransactionId", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetJobIdFromClientTransactionIdRequestBody
    End Class

    ''' <summary>
    ''' Credentials, then the caller's transaction id.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetJobIdFromClientTransactionIdRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
        ''' <summary>
        ''' Order 1 places it after Authentication. Nothing omits it.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public ClientTransactionId As String
    End Class

    ''' <summary>
    ''' The reply element is read into Body as GetJobIdFromClientTransactionIdResponseBody.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetJobIdFromClientTransactionIdResponse
        <MessageBodyMember(Name:="GetJobIdFromClientTransactionIdResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetJobIdFromClientTransactionIdResponseBody
    End Class

    ''' <summary>
    ''' Unwrapped reply whose body element is CalculatePriceInputResponse.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class CalculatePriceInputResponse
        <MessageBodyMember(Name:="CalculatePriceInputResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As CalculatePriceInputResponseBody
    End Class

    ''' <summary>
    ''' Wraps CalculatePriceInput_Response.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class CalculatePriceInputResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As CalculatePriceInput_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is GetContingent.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetContingentRequest
        <MessageBodyMember(Name:="GetContingent", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetContingentRequestBody
    End Class

    ''' <summary>
    ''' The credentials are the only field.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetContingentRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetContingentResponse
        <MessageBodyMember(Name:="GetContingentResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetContingentResponseBody
    End Class

    ''' <summary>
    ''' Wraps GetContingent_Response.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetContingentResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetContingent_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is GetAvailableEnvelopingMethods.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetAvailableEnvelopingMethodsRequest
        <MessageBodyMember(Name:="GetAvailableEnvelopingMethods", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetAvailableEnvelopingMethodsRequestBody
    End Class

    ''' <summary>
    ''' The credentials are the only field.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetAvailableEnvelopingMethodsRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetAvailableEnvelopingMethodsResponse
        <MessageBodyMember(Name:="GetAvailableEnvelopingMethodsResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetAvailableEnvelopingMethodsResponseBody
    End Class

    ''' <summary>
    ''' Wraps GetAvailableEnvelopingMethods_Response.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetAvailableEnvelopingMethodsResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetAvailableEnvelopingMethods_Response
    End Class

    ''' <summary>
    ''' The element name keeps the "Methodes" spelling, which the service's element must match.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetAvailablePaperMethodesRequest
        <MessageBodyMember(Name:="GetAvailablePaperMethodes", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetAvailablePaperMethodesRequestBody
    End Class

    ''' <summary>
    ''' The credentials are the only field.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetAvailablePaperMethodesRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
    End Class

    ''' <summary>
    ''' The reply element is GetAvailablePaperMethodesResponse.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetAvailablePaperMethodesResponse
        <MessageBodyMember(Name:="GetAvailablePaperMethodesResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetAvailablePaperMethodesResponseBody
    End Class

    ''' <summary>
    ''' The field type is spelled GetAvailablePaperMethods_Response. Only its data contract name and
    ''' namespace matter on the wire.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetAvailablePaperMethodesResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetAvailablePaperMethods_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is GetAvailableConvertMethods.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetAvailableConvertMethodsRequest
        <MessageBodyMember(Name:="GetAvailableConvertMethods", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetAvailableConvertMethodsRequestBody
    End Class

    ''' <summary>
    ''' The credentials are the only field.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetAvailableConvertMethodsRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetAvailableConvertMethodsResponse
        <MessageBodyMember(Name:="GetAvailableConvertMethodsResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetAvailableConvertMethodsResponseBody
    End Class

    ''' <summary>
    ''' Wraps GetAvailableConvertMethods_Response.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetAvailableConvertMethodsResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetAvailableConvertMethods_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is GetSupportedFileFormats.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetSupportedFileFormatsRequest
        <MessageBodyMember(Name:="GetSupportedFileFormats", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetSupportedFileFormatsRequestBody
    End Class

    ''' <summary>
    ''' The credentials are the only field.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetSupportedFileFormatsRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetSupportedFileFormatsResponse
        <MessageBodyMember(Name:="GetSupportedFileFormatsResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetSupportedFileFormatsResponseBody
    End Class

    ''' <summary>
    ''' Its Response type has no members, so the object only shows that a reply arrived.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetSupportedFileFormatsResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetSupportedFileFormats_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is GetAvailableDeliverByMethods.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetAvailableDeliverByMethodsRequest
        <MessageBodyMember(Name:="GetAvailableDeliverByMethods", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetAvailableDeliverByMethodsRequestBody
    End Class

    ''' <summary>
    ''' The credentials are the only field.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetAvailableDeliverByMethodsRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetAvailableDeliverByMethodsResponse
        <MessageBodyMember(Name:="GetAvailableDeliverByMethodsResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetAvailableDeliverByMethodsResponseBody
    End Class

    ''' <summary>
    ''' Its Response type has no members.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetAvailableDeliverByMethodsResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetAvailableDeliverByMethods_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is GetAttachments.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetAttachmentsRequest
        <MessageBodyMember(Name:="GetAttachments", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetAttachmentsRequestBody
    End Class

    ''' <summary>
    ''' Credentials, then GroupId.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetAttachmentsRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
        ''' <summary>
        ''' Nothing omits the group element.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public GroupId As String
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetAttachmentsResponse
        <MessageBodyMember(Name:="GetAttachmentsResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetAttachmentsResponseBody
    End Class

    ''' <summary>
    ''' Its Response type GetAttachments_Response has no members.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetAttachmentsResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetAttachments_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is GetUserGroups.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetUserGroupsRequest
        <MessageBodyMember(Name:="GetUserGroups", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetUserGroupsRequestBody
    End Class

    ''' <summary>
    ''' The credentials are the only field.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetUserGroupsRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetUserGroupsResponse
        <MessageBodyMember(Name:="GetUserGroupsResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetUserGroupsResponseBody
    End Class

    ''' <summary>
    ''' Its Response type GetUserGroups_Response has no members.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetUserGroupsResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetUserGroups_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is GetUsersInGroup.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetUsersInGroupRequest
        <MessageBodyMember(Name:="GetUsersInGroup", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetUsersInGroupRequestBody
    End Class

    ''' <summary>
    ''' Credentials, then GroupId.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetUsersInGroupRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
        ''' <summary>
        ''' Nothing omits the group element.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public GroupId As String
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetUsersInGroupResponse
        <MessageBodyMember(Name:="GetUsersInGroupResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetUsersInGroupResponseBody
    End Class

    ''' <summary>
    ''' Its Response type GetUsersInGroup_Response has no members.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetUsersInGroupResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetUsersInGroup_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is GetCostObjects.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetCostObjectsRequest
        <MessageBodyMember(Name:="GetCostObjects", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetCostObjectsRequestBody
    End Class

    ''' <summary>
    ''' Credentials, then GroupId.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetCostObjectsRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
        ''' <summary>
        ''' Nothing omits the group element.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public GroupId As String
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetCostObjectsResponse
        <MessageBodyMember(Name:="GetCostObjectsResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetCostObjectsResponseBody
    End Class

    ''' <summary>
    ''' Its Response type GetCostObjects_Response has no members.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetCostObjectsResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetCostObjects_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is GetAttachmentPreview.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetAttachmentPreviewRequest
        <MessageBodyMember(Name:="GetAttachmentPreview", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetAttachmentPreviewRequestBody
    End Class

    ''' <summary>
    ''' Fields go out as Authentication, AttachmentId, FirstPageOnly.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetAttachmentPreviewRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
        ''' <summary>
        ''' A Nothing id is not emitted.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public AttachmentId As String
        ''' <summary>
        ''' Only True is sent. False, the default, leaves the element out.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=2)>
        Public FirstPageOnly As Boolean
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetAttachmentPreviewResponse
        <MessageBodyMember(Name:="GetAttachmentPreviewResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetAttachmentPreviewResponseBody
    End Class

    ''' <summary>
    ''' Wraps GetAttachmentPreview_Response.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetAttachmentPreviewResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetAttachmentPreview_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is CreateCircularJob.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class CreateCircularJobRequest
        <MessageBodyMember(Name:="CreateCircularJob", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As CreateCircularJobRequestBody
    End Class

    ''' <summary>
    ''' Five parts, in the order Authentication, Options, File, PageMark, PageCount.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class CreateCircularJobRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public Options As Options
        <DataMember(EmitDefaultValue:=False, Order:=2)>
        Public File As File
        ''' <summary>
        ''' An unset PageMark is not emitted.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=3)>
        Public PageMark As String
        ''' <summary>
        ''' An Integer default of 0 is not emitted, so a PageCount of 0 reaches the service as a
        ''' missing element.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=4)>
        Public PageCount As Integer
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class CreateCircularJobResponse
        <MessageBodyMember(Name:="CreateCircularJobResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As CreateCircularJobResponseBody
    End Class

    ''' <summary>
    ''' Wraps CreateCircularJob_Response.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class CreateCircularJobResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As CreateCircularJob_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is CreateSerialJob.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class CreateSerialJobRequest
        <MessageBodyMember(Name:="CreateSerialJob", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As CreateSerialJobRequestBody
    End Class

    ''' <summary>
    ''' Credentials, Options and File, then the recipient data.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class CreateSerialJobRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public Options As Options
        <DataMember(EmitDefaultValue:=False, Order:=2)>
        Public File As File
        ''' <summary>
        ''' Bytes written as base64 text. Nothing omits the element.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=3)>
        Public RecipientsCSV() As Byte
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class CreateSerialJobResponse
        <MessageBodyMember(Name:="CreateSerialJobResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As CreateSerialJobResponseBody
    End Class

    ''' <summary>
    ''' Wraps CreateSerialJob_Response.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class CreateSerialJobResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As CreateSerialJob_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is GetAttachment.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetAttachmentRequest
        <MessageBodyMember(Name:="GetAttachment", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetAttachmentRequestBody
    End Class

    ''' <summary>
    ''' Credentials, then AttachmentId.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetAttachmentRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
        ''' <summary>
        ''' Nothing omits the id element.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public AttachmentId As String
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetAttachmentResponse
        <MessageBodyMember(Name:="GetAttachmentResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetAttachmentResponseBody
    End Class

    ''' <summary>
    ''' Wraps GetAttachment_Response.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetAttachmentResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetAttachment_Response
    End Class

    ''' <summary>
    ''' The element name keeps the "Methodes" spelling of the service.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetAvailableAttachmentMethodesRequest
        <MessageBodyMember(Name:="GetAvailableAttachmentMethodes", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetAvailableAttachmentMethodesRequestBody
    End Class

    ''' <summary>
    ''' The credentials are the only field.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetAvailableAttachmentMethodesRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
    End Class

    ''' <summary>
    ''' The reply element is GetAvailableAttachmentMethodesResponse.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetAvailableAttachmentMethodesResponse
        <MessageBodyMember(Name:="GetAvailableAttachmentMethodesResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetAvailableAttachmentMethodesResponseBody
    End Class

    ''' <summary>
    ''' The field type is spelled GetAvailableAttachmentMethods_Response. The wire uses its data
    ''' contract name.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetAvailableAttachmentMethodesResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetAvailableAttachmentMethods_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is GetJobsList.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetJobsListRequest
        <MessageBodyMember(Name:="GetJobsList", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetJobsListRequestBody
    End Class

    ''' <summary>
    ''' Fields go out as Authentication, Status, StartDate, EndDate.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetJobsListRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
        ''' <summary>
        ''' A plain Integer, not JobStatusEnum, so it goes as a number. A Status of 0, such as
        ''' CInt(JobStatusEnum.NoJob), is not sent at all.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public Status As Integer
        ''' <summary>
        ''' Date.MinValue, the unset default, is omitted.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=2)>
        Public StartDate As Date
        ''' <summary>
        ''' Also omitted when unset, so a request may carry only one of the two dates.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=3)>
        Public EndDate As Date
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetJobsListResponse
        <MessageBodyMember(Name:="GetJobsListResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetJobsListResponseBody
    End Class

    ''' <summary>
    ''' Wraps GetJobsList_Response.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetJobsListResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetJobsList_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is GetJobs.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetJobsRequest
        <MessageBodyMember(Name:="GetJobs", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetJobsRequestBody
    End Class

    ''' <summary>
    ''' The same four fields and order as GetJobsListRequestBody.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetJobsRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
        ''' <summary>
        ''' A plain Integer, and 0 is not emitted.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public Status As Integer
        ''' <summary>
        ''' Unset dates are omitted, as in GetJobsList.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=2)>
        Public StartDate As Date
        <DataMember(EmitDefaultValue:=False, Order:=3)>
        Public EndDate As Date
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetJobsResponse
        <MessageBodyMember(Name:="GetJobsResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetJobsResponseBody
    End Class

    ''' <summary>
    ''' Wraps GetJobs_Response.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetJobsResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetJobs_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is GetJobsByReferenceId.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetJobsByReferenceIdRequest
        <MessageBodyMember(Name:="GetJobsByReferenceId", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetJobsByReferenceIdRequestBody
    End Class

    ''' <summary>
    ''' Credentials, then ReferenceId.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetJobsByReferenceIdRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
        ''' <summary>
        ''' Nothing omits the element.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public ReferenceId As String
    End Class

    ''' <summary>
    ''' The reply element is GetJobsByReferenceIdResponse.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetJobsByReferenceIdResponse
        <MessageBodyMember(Name:="GetJobsByReferenceIdResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetJobsByReferenceIdResponseBody
    End Class

    ''' <summary>
    ''' Reuses GetJobs_Response, so code reading a GetJobs reply also reads this one.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetJobsByReferenceIdResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetJobs_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is GetAvailableJobStatusMethods.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetAvailableJobStatusMethodsRequest
        <MessageBodyMember(Name:="GetAvailableJobStatusMethods", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetAvailableJobStatusMethodsRequestBody
    End Class

    ''' <summary>
    ''' The credentials are the only field.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetAvailableJobStatusMethodsRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
    End Class

    ''' <summary>
    ''' The reply element is read into GetAvailableJobStatusMethodsResponseBody.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetAvailableJobStatusMethodsResponse
        <MessageBodyMember(Name:="GetAvailableJobStatusMethodsResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetAvailableJobStatusMethodsResponseBody
    End Class

    ''' <summary>
    ''' Unwrapped reply whose body element is GetJobsToApproveResponse.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetJobsToApproveResponse
        <MessageBodyMember(Name:="GetJobsToApproveResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetJobsToApproveResponseBody
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is CancelScheduledJob.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class CancelScheduledJobRequest
        <MessageBodyMember(Name:="CancelScheduledJob", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As CancelScheduledJobRequestBody
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is DeleteJob.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class DeleteJobRequest
        <MessageBodyMember(Name:="DeleteJob", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As DeleteJobRequestBody
    End Class

    ''' <summary>
    ''' The reply element DeleteJobResponse is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class DeleteJobResponse
        <MessageBodyMember(Name:="DeleteJobResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As DeleteJobResponseBody
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is IsJobProcessing.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class IsJobProcessingRequest
        <MessageBodyMember(Name:="IsJobProcessing", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As IsJobProcessingRequestBody
    End Class

    ''' <summary>
    ''' The reply element GetPriceListResponse is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetPriceListResponse
        <MessageBodyMember(Name:="GetPriceListResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetPriceListResponseBody
    End Class

    ''' <summary>
    ''' The body of the AddPreset reply, holding AddPreset_Response.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class AddPresetResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As AddPreset_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is DeletePreset.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class DeletePresetRequest
        <MessageBodyMember(Name:="DeletePreset", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As DeletePresetRequestBody
    End Class

    ''' <summary>
    ''' Credentials, then PresetId.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class DeletePresetRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
        ''' <summary>
        ''' Nothing omits the id element.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public PresetId As String
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class DeletePresetResponse
        <MessageBodyMember(Name:="DeletePresetResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As DeletePresetResponseBody
    End Class

    ''' <summary>
    ''' Wraps DeletePreset_Response.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class DeletePresetResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As DeletePreset_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is GetPresets.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetPresetsRequest
        <MessageBodyMember(Name:="GetPresets", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetPresetsRequestBody
    End Class

    ''' <summary>
    ''' The credentials are the only field.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetPresetsRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetPresetsResponse
        <MessageBodyMember(Name:="GetPresetsResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetPresetsResponseBody
    End Class

    ''' <summary>
    ''' Wraps GetPresets_Response.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetPresetsResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetPresets_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is UpdatePreset.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class UpdatePresetRequest
        <MessageBodyMember(Name:="UpdatePreset", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As UpdatePresetRequestBody
    End Class

    ''' <summary>
    ''' Credentials, then the Preset to store.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class UpdatePresetRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
        ''' <summary>
        ''' Serialized by the Preset data contract. Nothing leaves the element out.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public Preset As Preset
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class UpdatePresetResponse
        <MessageBodyMember(Name:="UpdatePresetResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As UpdatePresetResponseBody
    End Class

    ''' <summary>
    ''' Wraps UpdatePreset_Response.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class UpdatePresetResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As UpdatePreset_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is GetPresetById.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetPresetByIdRequest
        <MessageBodyMember(Name:="GetPresetById", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetPresetByIdRequestBody
    End Class

    ''' <summary>
    ''' Credentials, then PresetId.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetPresetByIdRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
        ''' <summary>
        ''' Nothing omits the id element.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public PresetId As String
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetPresetByIdResponse
        <MessageBodyMember(Name:="GetPresetByIdResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetPresetByIdResponseBody
    End Class

    ''' <summary>
    ''' Wraps GetPresetById_Response.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetPresetByIdResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetPresetById_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is GetInvoiceByInvoiceNumber.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetInvoiceByInvoiceNumberRequest
        <MessageBodyMember(Name:="GetInvoiceByInvoiceNumber", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetInvoiceByInvoiceNumberRequestBody
    End Class

    ''' <summary>
    ''' Credentials, then InvoiceNumber.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetInvoiceByInvoiceNumberRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
        ''' <summary>
        ''' Nothing omits the number element.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public InvoiceNumber As String
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetInvoiceByInvoiceNumberResponse
        <MessageBodyMember(Name:="GetInvoiceByInvoiceNumberResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetInvoiceByInvoiceNumberResponseBody
    End Class

    ''' <summary>
    ''' Uses the same GetInvoice_Response as the lookup by job id.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetInvoiceByInvoiceNumberResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetInvoice_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is GetInvoiceByJobId.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetInvoiceByJobIdRequest
        <MessageBodyMember(Name:="GetInvoiceByJobId", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetInvoiceByJobIdRequestBody
    End Class

    ''' <summary>
    ''' Credentials, then JobId.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetInvoiceByJobIdRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
        ''' <summary>
        ''' Nothing omits the id element.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public JobId As String
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetInvoiceByJobIdResponse
        <MessageBodyMember(Name:="GetInvoiceByJobIdResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetInvoiceByJobIdResponseBody
    End Class

    ''' <summary>
    ''' Shares GetInvoice_Response with GetInvoiceByInvoiceNumberResponseBody.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetInvoiceByJobIdResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetInvoice_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is GetInvoices.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetInvoicesRequest
        <MessageBodyMember(Name:="GetInvoices", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetInvoicesRequestBody
    End Class

    ''' <summary>
    ''' Element names follow the field names as written, so renaming a field changes the XML.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetInvoicesRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
        ''' <summary>
        ''' Sent as the element "startDate". It is omitted when unset.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public startDate As Date
        ''' <summary>
        ''' Sent as "endDate". It is omitted when unset.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=2)>
        Public endDate As Date
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetInvoicesResponse
        <MessageBodyMember(Name:="GetInvoicesResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetInvoicesResponseBody
    End Class

    ''' <summary>
    ''' Wraps GetInvoices_Response.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetInvoicesResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetInvoices_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is GetSignedFiles.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetSignedFilesRequest
        <MessageBodyMember(Name:="GetSignedFiles", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetSignedFilesRequestBody
    End Class

    ''' <summary>
    ''' Fields go out as Authentication, JobId, Compressed.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetSignedFilesRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
        ''' <summary>
        ''' Nothing omits the id element.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public JobId As String
        ''' <summary>
        ''' Only True is emitted. False leaves the element out.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=2)>
        Public Compressed As Boolean
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class GetSignedFilesResponse
        <MessageBodyMember(Name:="GetSignedFilesResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As GetSignedFilesResponseBody
    End Class

    ''' <summary>
    ''' Its Response type GetSignedFiles_Response has no members.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetSignedFilesResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As GetSignedFiles_Response
    End Class

    ''' <summary>
    ''' Unwrapped request whose body element is DisableConsolidatedConsignment.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class DisableConsolidatedConsignmentRequest
        <MessageBodyMember(Name:="DisableConsolidatedConsignment", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As DisableConsolidatedConsignmentRequestBody
    End Class

    ''' <summary>
    ''' The same two fields, in the same order, as the enable request.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class DisableConsolidatedConsignmentRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Authentication As Credential
        ''' <summary>
        ''' Nothing omits the id element.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=1)>
        Public ConsolidatedConsignmentId As String
    End Class

    ''' <summary>
    ''' The reply element is read into Body.
    ''' </summary>
    <MessageContract(IsWrapped:=False)>
    Public Class DisableConsolidatedConsignmentResponse
        <MessageBodyMember(Name:="DisableConsolidatedConsignmentResponse", [Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/", Order:=0)>
        Public Body As DisableConsolidatedConsignmentResponseBody
    End Class

    ''' <summary>
    ''' Wraps DisableConsolidatedConsignment_Response.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class DisableConsolidatedConsignmentResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)>
        Public Response As DisableConsolidatedConsignment_Response
    End Class

    ''' <summary>
    ''' With no DataMember, the serializer creates the object and skips the reply element's
    ''' children, so nothing of the reply is kept.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class CheckRecipientForDelivery_Response
    End Class

    ''' <summary>
    ''' No members, so a GetAttachments reply yields an empty object whatever the service returns.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetAttachments_Response
    End Class

    ''' <summary>
    ''' No members. The reply's content is skipped on reading.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetAvailableDeliverByMethods_Response
    End Class

    ''' <summary>
    ''' No members. The reply's content is skipped on reading.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetAvailableJobStatusMethods_Response
    End Class

    ''' <summary>
    ''' No members, so GetCostObjects replies carry no data to the caller.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetCostObjects_Response
    End Class

    ''' <summary>
    ''' No members. The reply's content is skipped on reading.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetPriceList_Response
    End Class

    ''' <summary>
    ''' No members, so the files in a GetSignedFiles reply are not read.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetSignedFiles_Response
    End Class

    ''' <summary>
    ''' No members. The reply's content is skipped on reading.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetSupportedFileFormats_Response
    End Class

    ''' <summary>
    ''' No members. The reply's content is skipped on reading.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetUserGroups_Response
    End Class

    ''' <summary>
    ''' No members. The reply's content is skipped on reading.
    ''' </summary>
    <DataContract([Namespace]:="https://api.confidence-center.de/hybrid/1.0.1/")>
    Public Class GetUsersInGroup_Response
    End Class

End Namespace
