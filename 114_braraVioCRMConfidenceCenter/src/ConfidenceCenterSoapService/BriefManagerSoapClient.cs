namespace braraVio.CRM.ConfidenceCenter.ConfidenceCenterSoapService {
    using System.Diagnostics;
    using System;
    using System.Xml.Serialization;
    using System.ServiceModel;
    using System.ComponentModel;
    using System.CodeDom.Compiler;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    internal class BriefManagerSoapClient : System.ServiceModel.ClientBase<BriefManagerSoap>, BriefManagerSoap {
        
        public BriefManagerSoapClient() {
        }
        
        public BriefManagerSoapClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public BriefManagerSoapClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public BriefManagerSoapClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public BriefManagerSoapClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        EnableConsolidatedConsignmentResponse BriefManagerSoap.EnableConsolidatedConsignment(EnableConsolidatedConsignmentRequest request) {
            return base.Channel.EnableConsolidatedConsignment(request);
        }
        
        public EnableConsolidatedConsignment_Response EnableConsolidatedConsignment(Credential Authentication, string ConsolidatedConsignmentId) {
            EnableConsolidatedConsignmentRequest inValue = new EnableConsolidatedConsignmentRequest();
            inValue.Body = new EnableConsolidatedConsignmentRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.ConsolidatedConsignmentId = ConsolidatedConsignmentId;
            EnableConsolidatedConsignmentResponse retVal = ((BriefManagerSoap)(this)).EnableConsolidatedConsignment(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetConsolidatedConsignmentsResponse BriefManagerSoap.GetConsolidatedConsignments(GetConsolidatedConsignmentsRequest request) {
            return base.Channel.GetConsolidatedConsignments(request);
        }
        
        public GetConsolidatedConsignments_Response GetConsolidatedConsignments(Credential Authentication) {
            GetConsolidatedConsignmentsRequest inValue = new GetConsolidatedConsignmentsRequest();
            inValue.Body = new GetConsolidatedConsignmentsRequestBody();
            inValue.Body.Authentication = Authentication;
            GetConsolidatedConsignmentsResponse retVal = ((BriefManagerSoap)(this)).GetConsolidatedConsignments(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetNotificationsResponse BriefManagerSoap.GetNotifications(GetNotificationsRequest request) {
            return base.Channel.GetNotifications(request);
        }
        
        public GetNotifications_Response GetNotifications(Credential Authentication, System.DateTime StartDate, bool Open) {
            GetNotificationsRequest inValue = new GetNotificationsRequest();
            inValue.Body = new GetNotificationsRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.StartDate = StartDate;
            inValue.Body.Open = Open;
            GetNotificationsResponse retVal = ((BriefManagerSoap)(this)).GetNotifications(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetSignatureResponse BriefManagerSoap.GetSignature(GetSignatureRequest request) {
            return base.Channel.GetSignature(request);
        }
        
        public GetSignature_Response GetSignature(Credential Authentication) {
            GetSignatureRequest inValue = new GetSignatureRequest();
            inValue.Body = new GetSignatureRequestBody();
            inValue.Body.Authentication = Authentication;
            GetSignatureResponse retVal = ((BriefManagerSoap)(this)).GetSignature(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetSignaturesResponse BriefManagerSoap.GetSignatures(GetSignaturesRequest request) {
            return base.Channel.GetSignatures(request);
        }
        
        public GetSignatures_Response GetSignatures(Credential Authentication, string GroupId) {
            GetSignaturesRequest inValue = new GetSignaturesRequest();
            inValue.Body = new GetSignaturesRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.GroupId = GroupId;
            GetSignaturesResponse retVal = ((BriefManagerSoap)(this)).GetSignatures(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetAllowedFaxCountriesResponse BriefManagerSoap.GetAllowedFaxCountries(GetAllowedFaxCountriesRequest request) {
            return base.Channel.GetAllowedFaxCountries(request);
        }
        
        public GetAllowedFaxCountries_Response GetAllowedFaxCountries(Credential Authentication) {
            GetAllowedFaxCountriesRequest inValue = new GetAllowedFaxCountriesRequest();
            inValue.Body = new GetAllowedFaxCountriesRequestBody();
            inValue.Body.Authentication = Authentication;
            GetAllowedFaxCountriesResponse retVal = ((BriefManagerSoap)(this)).GetAllowedFaxCountries(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetAllowedSmsCountriesAndCodesResponse BriefManagerSoap.GetAllowedSmsCountriesAndCodes(GetAllowedSmsCountriesAndCodesRequest request) {
            return base.Channel.GetAllowedSmsCountriesAndCodes(request);
        }
        
        public GetAllowedSmsCountriesAndCodes_Response GetAllowedSmsCountriesAndCodes(Credential Authentication) {
            GetAllowedSmsCountriesAndCodesRequest inValue = new GetAllowedSmsCountriesAndCodesRequest();
            inValue.Body = new GetAllowedSmsCountriesAndCodesRequestBody();
            inValue.Body.Authentication = Authentication;
            GetAllowedSmsCountriesAndCodesResponse retVal = ((BriefManagerSoap)(this)).GetAllowedSmsCountriesAndCodes(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        CheckAuthResponse BriefManagerSoap.CheckAuth(CheckAuthRequest request) {
            return base.Channel.CheckAuth(request);
        }
        
        public CheckAuth_Response CheckAuth(Credential Authentication) {
            CheckAuthRequest inValue = new CheckAuthRequest();
            inValue.Body = new CheckAuthRequestBody();
            inValue.Body.Authentication = Authentication;
            CheckAuthResponse retVal = ((BriefManagerSoap)(this)).CheckAuth(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        CreateSmsResponse BriefManagerSoap.CreateSms(CreateSmsRequest request) {
            return base.Channel.CreateSms(request);
        }
        
        public CreateSms_Response CreateSms(Credential Authentication, Options Options) {
            CreateSmsRequest inValue = new CreateSmsRequest();
            inValue.Body = new CreateSmsRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.Options = Options;
            CreateSmsResponse retVal = ((BriefManagerSoap)(this)).CreateSms(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        CreateJobResponse BriefManagerSoap.CreateJob(CreateJobRequest request) {
            return base.Channel.CreateJob(request);
        }
        
        public CreateJob_Response CreateJob(Credential Authentication, Options Options, File File) {
            CreateJobRequest inValue = new CreateJobRequest();
            inValue.Body = new CreateJobRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.Options = Options;
            inValue.Body.File = File;
            CreateJobResponse retVal = ((BriefManagerSoap)(this)).CreateJob(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        CreateAdvertisingJobResponse BriefManagerSoap.CreateAdvertisingJob(CreateAdvertisingJobRequest request) {
            return base.Channel.CreateAdvertisingJob(request);
        }
        
        public CreateAdvertisingJob_Response CreateAdvertisingJob(Credential Authentication, Options Options, File File, byte[] Recipients) {
            CreateAdvertisingJobRequest inValue = new CreateAdvertisingJobRequest();
            inValue.Body = new CreateAdvertisingJobRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.Options = Options;
            inValue.Body.File = File;
            inValue.Body.Recipients = Recipients;
            CreateAdvertisingJobResponse retVal = ((BriefManagerSoap)(this)).CreateAdvertisingJob(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        CreateBatchJobResponse BriefManagerSoap.CreateBatchJob(CreateBatchJobRequest request) {
            return base.Channel.CreateBatchJob(request);
        }
        
        public CreateBatchJob_Response CreateBatchJob(Credential Authentication, Options Options, File[] Files) {
            CreateBatchJobRequest inValue = new CreateBatchJobRequest();
            inValue.Body = new CreateBatchJobRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.Options = Options;
            inValue.Body.Files = Files;
            CreateBatchJobResponse retVal = ((BriefManagerSoap)(this)).CreateBatchJob(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetJobStatusResponse BriefManagerSoap.GetJobStatus(GetJobStatusRequest request) {
            return base.Channel.GetJobStatus(request);
        }
        
        public GetJobstatus_Response GetJobStatus(Credential Authentication, string JobId) {
            GetJobStatusRequest inValue = new GetJobStatusRequest();
            inValue.Body = new GetJobStatusRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.JobId = JobId;
            GetJobStatusResponse retVal = ((BriefManagerSoap)(this)).GetJobStatus(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetJobIdFromClientTransactionIdResponse BriefManagerSoap.GetJobIdFromClientTransactionId(GetJobIdFromClientTransactionIdRequest request) {
            return base.Channel.GetJobIdFromClientTransactionId(request);
        }
        
        public GetJobIdFromClientTransactionId_Response GetJobIdFromClientTransactionId(Credential Authentication, string ClientTransactionId) {
            GetJobIdFromClientTransactionIdRequest inValue = new GetJobIdFromClientTransactionIdRequest();
            inValue.Body = new GetJobIdFromClientTransactionIdRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.ClientTransactionId = ClientTransactionId;
            GetJobIdFromClientTransactionIdResponse retVal = ((BriefManagerSoap)(this)).GetJobIdFromClientTransactionId(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        PreviewDocumentFirstPageResponse BriefManagerSoap.PreviewDocumentFirstPage(PreviewDocumentFirstPageRequest request) {
            return base.Channel.PreviewDocumentFirstPage(request);
        }
        
        public PreviewDocumentFirstPage_Response PreviewDocumentFirstPage(Credential Authentication, File PdfFile, int Enveloping, bool grayOut, bool highlight, int width) {
            PreviewDocumentFirstPageRequest inValue = new PreviewDocumentFirstPageRequest();
            inValue.Body = new PreviewDocumentFirstPageRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.PdfFile = PdfFile;
            inValue.Body.Enveloping = Enveloping;
            inValue.Body.grayOut = grayOut;
            inValue.Body.highlight = highlight;
            inValue.Body.width = width;
            PreviewDocumentFirstPageResponse retVal = ((BriefManagerSoap)(this)).PreviewDocumentFirstPage(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        PreviewDocumentRecipientResponse BriefManagerSoap.PreviewDocumentRecipient(PreviewDocumentRecipientRequest request) {
            return base.Channel.PreviewDocumentRecipient(request);
        }
        
        public PreviewDocumentRecipient_Response PreviewDocumentRecipient(Credential Authentication, File PdfFile, int Enveloping) {
            PreviewDocumentRecipientRequest inValue = new PreviewDocumentRecipientRequest();
            inValue.Body = new PreviewDocumentRecipientRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.PdfFile = PdfFile;
            inValue.Body.Enveloping = Enveloping;
            PreviewDocumentRecipientResponse retVal = ((BriefManagerSoap)(this)).PreviewDocumentRecipient(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetDocumentRecipientResponse BriefManagerSoap.GetDocumentRecipient(GetDocumentRecipientRequest request) {
            return base.Channel.GetDocumentRecipient(request);
        }
        
        public GetDocumentRecipient_Response GetDocumentRecipient(Credential Authentication, File PdfFile, int Enveloping) {
            GetDocumentRecipientRequest inValue = new GetDocumentRecipientRequest();
            inValue.Body = new GetDocumentRecipientRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.PdfFile = PdfFile;
            inValue.Body.Enveloping = Enveloping;
            GetDocumentRecipientResponse retVal = ((BriefManagerSoap)(this)).GetDocumentRecipient(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        CalculateAdvertisingJobResponse BriefManagerSoap.CalculateAdvertisingJob(CalculateAdvertisingJobRequest request) {
            return base.Channel.CalculateAdvertisingJob(request);
        }
        
        public CalculateAdvertisingJob_Response CalculateAdvertisingJob(Credential Authentication, File File, byte[] Recipients) {
            CalculateAdvertisingJobRequest inValue = new CalculateAdvertisingJobRequest();
            inValue.Body = new CalculateAdvertisingJobRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.File = File;
            inValue.Body.Recipients = Recipients;
            CalculateAdvertisingJobResponse retVal = ((BriefManagerSoap)(this)).CalculateAdvertisingJob(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        CalculateAdvertisingJobInputResponse BriefManagerSoap.CalculateAdvertisingJobInput(CalculateAdvertisingJobInputRequest request) {
            return base.Channel.CalculateAdvertisingJobInput(request);
        }
        
        public CalculateAdvertisingJobInput_Response CalculateAdvertisingJobInput(Credential Authentication, int Pages, bool Color, bool Duplex, int Enveloping, int RecipientsNational, int RecipientsInternational, bool HeavyPaper, int NotePaperWeight, bool OwnPaper) {
            CalculateAdvertisingJobInputRequest inValue = new CalculateAdvertisingJobInputRequest();
            inValue.Body = new CalculateAdvertisingJobInputRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.Pages = Pages;
            inValue.Body.Color = Color;
            inValue.Body.Duplex = Duplex;
            inValue.Body.Enveloping = Enveloping;
            inValue.Body.RecipientsNational = RecipientsNational;
            inValue.Body.RecipientsInternational = RecipientsInternational;
            inValue.Body.HeavyPaper = HeavyPaper;
            inValue.Body.NotePaperWeight = NotePaperWeight;
            inValue.Body.OwnPaper = OwnPaper;
            CalculateAdvertisingJobInputResponse retVal = ((BriefManagerSoap)(this)).CalculateAdvertisingJobInput(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        CalculatePriceResponse BriefManagerSoap.CalculatePrice(CalculatePriceRequest request) {
            return base.Channel.CalculatePrice(request);
        }
        
        public CalculatePrice_Response CalculatePrice(Credential Authentication, Options Options, File File) {
            CalculatePriceRequest inValue = new CalculatePriceRequest();
            inValue.Body = new CalculatePriceRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.Options = Options;
            inValue.Body.File = File;
            CalculatePriceResponse retVal = ((BriefManagerSoap)(this)).CalculatePrice(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        CalculatePriceShortResponse BriefManagerSoap.CalculatePriceShort(CalculatePriceShortRequest request) {
            return base.Channel.CalculatePriceShort(request);
        }
        
        public CalculatePriceInput_Response CalculatePriceShort(Credential Authentication, byte[] PageWithRecipient, int Pages, bool Color, bool Duplex, int Enveloping, int Transport, int Attachments, bool TackAttachments, string SmsRecipient, string FaxRecipient, string SmsMessage, int PaymentForm) {
            CalculatePriceShortRequest inValue = new CalculatePriceShortRequest();
            inValue.Body = new CalculatePriceShortRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.PageWithRecipient = PageWithRecipient;
            inValue.Body.Pages = Pages;
            inValue.Body.Color = Color;
            inValue.Body.Duplex = Duplex;
            inValue.Body.Enveloping = Enveloping;
            inValue.Body.Transport = Transport;
            inValue.Body.Attachments = Attachments;
            inValue.Body.TackAttachments = TackAttachments;
            inValue.Body.SmsRecipient = SmsRecipient;
            inValue.Body.FaxRecipient = FaxRecipient;
            inValue.Body.SmsMessage = SmsMessage;
            inValue.Body.PaymentForm = PaymentForm;
            CalculatePriceShortResponse retVal = ((BriefManagerSoap)(this)).CalculatePriceShort(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        CalculatePriceInputResponse BriefManagerSoap.CalculatePriceInput(CalculatePriceInputRequest request) {
            return base.Channel.CalculatePriceInput(request);
        }
        
        public CalculatePriceInput_Response CalculatePriceInput(Credential Authentication, int Pages, bool Color, bool Duplex, int Enveloping, int Postage, int Transport, string SmsRecipient, string FaxRecipient, string SmsMessage, int PaymentForm) {
            CalculatePriceInputRequest inValue = new CalculatePriceInputRequest();
            inValue.Body = new CalculatePriceInputRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.Pages = Pages;
            inValue.Body.Color = Color;
            inValue.Body.Duplex = Duplex;
            inValue.Body.Enveloping = Enveloping;
            inValue.Body.Postage = Postage;
            inValue.Body.Transport = Transport;
            inValue.Body.SmsRecipient = SmsRecipient;
            inValue.Body.FaxRecipient = FaxRecipient;
            inValue.Body.SmsMessage = SmsMessage;
            inValue.Body.PaymentForm = PaymentForm;
            CalculatePriceInputResponse retVal = ((BriefManagerSoap)(this)).CalculatePriceInput(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetContingentResponse BriefManagerSoap.GetContingent(GetContingentRequest request) {
            return base.Channel.GetContingent(request);
        }
        
        public GetContingent_Response GetContingent(Credential Authentication) {
            GetContingentRequest inValue = new GetContingentRequest();
            inValue.Body = new GetContingentRequestBody();
            inValue.Body.Authentication = Authentication;
            GetContingentResponse retVal = ((BriefManagerSoap)(this)).GetContingent(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetAvailableEnvelopingMethodsResponse BriefManagerSoap.GetAvailableEnvelopingMethods(GetAvailableEnvelopingMethodsRequest request) {
            return base.Channel.GetAvailableEnvelopingMethods(request);
        }
        
        public GetAvailableEnvelopingMethods_Response GetAvailableEnvelopingMethods(Credential Authentication) {
            GetAvailableEnvelopingMethodsRequest inValue = new GetAvailableEnvelopingMethodsRequest();
            inValue.Body = new GetAvailableEnvelopingMethodsRequestBody();
            inValue.Body.Authentication = Authentication;
            GetAvailableEnvelopingMethodsResponse retVal = ((BriefManagerSoap)(this)).GetAvailableEnvelopingMethods(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetAvailablePaperMethodesResponse BriefManagerSoap.GetAvailablePaperMethodes(GetAvailablePaperMethodesRequest request) {
            return base.Channel.GetAvailablePaperMethodes(request);
        }
        
        public GetAvailablePaperMethods_Response GetAvailablePaperMethodes(Credential Authentication) {
            GetAvailablePaperMethodesRequest inValue = new GetAvailablePaperMethodesRequest();
            inValue.Body = new GetAvailablePaperMethodesRequestBody();
            inValue.Body.Authentication = Authentication;
            GetAvailablePaperMethodesResponse retVal = ((BriefManagerSoap)(this)).GetAvailablePaperMethodes(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetAvailableConvertMethodsResponse BriefManagerSoap.GetAvailableConvertMethods(GetAvailableConvertMethodsRequest request) {
            return base.Channel.GetAvailableConvertMethods(request);
        }
        
        public GetAvailableConvertMethods_Response GetAvailableConvertMethods(Credential Authentication) {
            GetAvailableConvertMethodsRequest inValue = new GetAvailableConvertMethodsRequest();
            inValue.Body = new GetAvailableConvertMethodsRequestBody();
            inValue.Body.Authentication = Authentication;
            GetAvailableConvertMethodsResponse retVal = ((BriefManagerSoap)(this)).GetAvailableConvertMethods(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetSupportedFileFormatsResponse BriefManagerSoap.GetSupportedFileFormats(GetSupportedFileFormatsRequest request) {
            return base.Channel.GetSupportedFileFormats(request);
        }
        
        public GetSupportedFileFormats_Response GetSupportedFileFormats(Credential Authentication) {
            GetSupportedFileFormatsRequest inValue = new GetSupportedFileFormatsRequest();
            inValue.Body = new GetSupportedFileFormatsRequestBody();
            inValue.Body.Authentication = Authentication;
            GetSupportedFileFormatsResponse retVal = ((BriefManagerSoap)(this)).GetSupportedFileFormats(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetAvailableDeliverByMethodsResponse BriefManagerSoap.GetAvailableDeliverByMethods(GetAvailableDeliverByMethodsRequest request) {
            return base.Channel.GetAvailableDeliverByMethods(request);
        }
        
        public GetAvailableDeliverByMethods_Response GetAvailableDeliverByMethods(Credential Authentication) {
            GetAvailableDeliverByMethodsRequest inValue = new GetAvailableDeliverByMethodsRequest();
            inValue.Body = new GetAvailableDeliverByMethodsRequestBody();
            inValue.Body.Authentication = Authentication;
            GetAvailableDeliverByMethodsResponse retVal = ((BriefManagerSoap)(this)).GetAvailableDeliverByMethods(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetAttachmentsResponse BriefManagerSoap.GetAttachments(GetAttachmentsRequest request) {
            return base.Channel.GetAttachments(request);
        }
        
        public GetAttachments_Response GetAttachments(Credential Authentication, string GroupId) {
            GetAttachmentsRequest inValue = new GetAttachmentsRequest();
            inValue.Body = new GetAttachmentsRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.GroupId = GroupId;
            GetAttachmentsResponse retVal = ((BriefManagerSoap)(this)).GetAttachments(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetUserGroupsResponse BriefManagerSoap.GetUserGroups(GetUserGroupsRequest request) {
            return base.Channel.GetUserGroups(request);
        }
        
        public GetUserGroups_Response GetUserGroups(Credential Authentication) {
            GetUserGroupsRequest inValue = new GetUserGroupsRequest();
            inValue.Body = new GetUserGroupsRequestBody();
            inValue.Body.Authentication = Authentication;
            GetUserGroupsResponse retVal = ((BriefManagerSoap)(this)).GetUserGroups(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetUsersInGroupResponse BriefManagerSoap.GetUsersInGroup(GetUsersInGroupRequest request) {
            return base.Channel.GetUsersInGroup(request);
        }
        
        public GetUsersInGroup_Response GetUsersInGroup(Credential Authentication, string GroupId) {
            GetUsersInGroupRequest inValue = new GetUsersInGroupRequest();
            inValue.Body = new GetUsersInGroupRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.GroupId = GroupId;
            GetUsersInGroupResponse retVal = ((BriefManagerSoap)(this)).GetUsersInGroup(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetCostObjectsResponse BriefManagerSoap.GetCostObjects(GetCostObjectsRequest request) {
            return base.Channel.GetCostObjects(request);
        }
        
        public GetCostObjects_Response GetCostObjects(Credential Authentication, string GroupId) {
            GetCostObjectsRequest inValue = new GetCostObjectsRequest();
            inValue.Body = new GetCostObjectsRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.GroupId = GroupId;
            GetCostObjectsResponse retVal = ((BriefManagerSoap)(this)).GetCostObjects(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetAttachmentPreviewResponse BriefManagerSoap.GetAttachmentPreview(GetAttachmentPreviewRequest request) {
            return base.Channel.GetAttachmentPreview(request);
        }
        
        public GetAttachmentPreview_Response GetAttachmentPreview(Credential Authentication, string AttachmentId, bool FirstPageOnly) {
            GetAttachmentPreviewRequest inValue = new GetAttachmentPreviewRequest();
            inValue.Body = new GetAttachmentPreviewRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.AttachmentId = AttachmentId;
            inValue.Body.FirstPageOnly = FirstPageOnly;
            GetAttachmentPreviewResponse retVal = ((BriefManagerSoap)(this)).GetAttachmentPreview(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        CreateCircularJobResponse BriefManagerSoap.CreateCircularJob(CreateCircularJobRequest request) {
            return base.Channel.CreateCircularJob(request);
        }
        
        public CreateCircularJob_Response CreateCircularJob(Credential Authentication, Options Options, File File, string PageMark, int PageCount) {
            CreateCircularJobRequest inValue = new CreateCircularJobRequest();
            inValue.Body = new CreateCircularJobRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.Options = Options;
            inValue.Body.File = File;
            inValue.Body.PageMark = PageMark;
            inValue.Body.PageCount = PageCount;
            CreateCircularJobResponse retVal = ((BriefManagerSoap)(this)).CreateCircularJob(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        CreateSerialJobResponse BriefManagerSoap.CreateSerialJob(CreateSerialJobRequest request) {
            return base.Channel.CreateSerialJob(request);
        }
        
        public CreateSerialJob_Response CreateSerialJob(Credential Authentication, Options Options, File File, byte[] RecipientsCSV) {
            CreateSerialJobRequest inValue = new CreateSerialJobRequest();
            inValue.Body = new CreateSerialJobRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.Options = Options;
            inValue.Body.File = File;
            inValue.Body.RecipientsCSV = RecipientsCSV;
            CreateSerialJobResponse retVal = ((BriefManagerSoap)(this)).CreateSerialJob(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetAttachmentResponse BriefManagerSoap.GetAttachment(GetAttachmentRequest request) {
            return base.Channel.GetAttachment(request);
        }
        
        public GetAttachment_Response GetAttachment(Credential Authentication, string AttachmentId) {
            GetAttachmentRequest inValue = new GetAttachmentRequest();
            inValue.Body = new GetAttachmentRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.AttachmentId = AttachmentId;
            GetAttachmentResponse retVal = ((BriefManagerSoap)(this)).GetAttachment(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetAvailableAttachmentMethodesResponse BriefManagerSoap.GetAvailableAttachmentMethodes(GetAvailableAttachmentMethodesRequest request) {
            return base.Channel.GetAvailableAttachmentMethodes(request);
        }
        
        public GetAvailableAttachmentMethods_Response GetAvailableAttachmentMethodes(Credential Authentication) {
            GetAvailableAttachmentMethodesRequest inValue = new GetAvailableAttachmentMethodesRequest();
            inValue.Body = new GetAvailableAttachmentMethodesRequestBody();
            inValue.Body.Authentication = Authentication;
            GetAvailableAttachmentMethodesResponse retVal = ((BriefManagerSoap)(this)).GetAvailableAttachmentMethodes(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetJobsListResponse BriefManagerSoap.GetJobsList(GetJobsListRequest request) {
            return base.Channel.GetJobsList(request);
        }
        
        public GetJobsList_Response GetJobsList(Credential Authentication, int Status, System.DateTime StartDate, System.DateTime EndDate) {
            GetJobsListRequest inValue = new GetJobsListRequest();
            inValue.Body = new GetJobsListRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.Status = Status;
            inValue.Body.StartDate = StartDate;
            inValue.Body.EndDate = EndDate;
            GetJobsListResponse retVal = ((BriefManagerSoap)(this)).GetJobsList(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetJobsResponse BriefManagerSoap.GetJobs(GetJobsRequest request) {
            return base.Channel.GetJobs(request);
        }
        
        public GetJobs_Response GetJobs(Credential Authentication, int Status, System.DateTime StartDate, System.DateTime EndDate) {
            GetJobsRequest inValue = new GetJobsRequest();
            inValue.Body = new GetJobsRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.Status = Status;
            inValue.Body.StartDate = StartDate;
            inValue.Body.EndDate = EndDate;
            GetJobsResponse retVal = ((BriefManagerSoap)(this)).GetJobs(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetJobsByReferenceIdResponse BriefManagerSoap.GetJobsByReferenceId(GetJobsByReferenceIdRequest request) {
            return base.Channel.GetJobsByReferenceId(request);
        }
        
        public GetJobs_Response GetJobsByReferenceId(Credential Authentication, string ReferenceId) {
            GetJobsByReferenceIdRequest inValue = new GetJobsByReferenceIdRequest();
            inValue.Body = new GetJobsByReferenceIdRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.ReferenceId = ReferenceId;
            GetJobsByReferenceIdResponse retVal = ((BriefManagerSoap)(this)).GetJobsByReferenceId(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetAvailableJobStatusMethodsResponse BriefManagerSoap.GetAvailableJobStatusMethods(GetAvailableJobStatusMethodsRequest request) {
            return base.Channel.GetAvailableJobStatusMethods(request);
        }
        
        public GetAvailableJobStatusMethods_Response GetAvailableJobStatusMethods(Credential Authentication) {
            GetAvailableJobStatusMethodsRequest inValue = new GetAvailableJobStatusMethodsRequest();
            inValue.Body = new GetAvailableJobStatusMethodsRequestBody();
            inValue.Body.Authentication = Authentication;
            GetAvailableJobStatusMethodsResponse retVal = ((BriefManagerSoap)(this)).GetAvailableJobStatusMethods(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ApproveJobResponse BriefManagerSoap.ApproveJob(ApproveJobRequest request) {
            return base.Channel.ApproveJob(request);
        }
        
        public ApproveJob_Response ApproveJob(Credential Authentication, string jobId) {
            ApproveJobRequest inValue = new ApproveJobRequest();
            inValue.Body = new ApproveJobRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.jobId = jobId;
            ApproveJobResponse retVal = ((BriefManagerSoap)(this)).ApproveJob(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        CancelJobResponse BriefManagerSoap.CancelJob(CancelJobRequest request) {
            return base.Channel.CancelJob(request);
        }
        
        public CancelJob_Response CancelJob(Credential Authentication, string JobId) {
            CancelJobRequest inValue = new CancelJobRequest();
            inValue.Body = new CancelJobRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.JobId = JobId;
            CancelJobResponse retVal = ((BriefManagerSoap)(this)).CancelJob(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        CheckRecipientForDeliveryResponse BriefManagerSoap.CheckRecipientForDelivery(CheckRecipientForDeliveryRequest request) {
            return base.Channel.CheckRecipientForDelivery(request);
        }
        
        public CheckRecipientForDelivery_Response CheckRecipientForDelivery(Credential Authentication, Recipient Recipient) {
            CheckRecipientForDeliveryRequest inValue = new CheckRecipientForDeliveryRequest();
            inValue.Body = new CheckRecipientForDeliveryRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.Recipient = Recipient;
            CheckRecipientForDeliveryResponse retVal = ((BriefManagerSoap)(this)).CheckRecipientForDelivery(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetJobsToApproveResponse BriefManagerSoap.GetJobsToApprove(GetJobsToApproveRequest request) {
            return base.Channel.GetJobsToApprove(request);
        }
        
        public GetJobs_Response GetJobsToApprove(Credential Authentication) {
            GetJobsToApproveRequest inValue = new GetJobsToApproveRequest();
            inValue.Body = new GetJobsToApproveRequestBody();
            inValue.Body.Authentication = Authentication;
            GetJobsToApproveResponse retVal = ((BriefManagerSoap)(this)).GetJobsToApprove(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        CancelScheduledJobResponse BriefManagerSoap.CancelScheduledJob(CancelScheduledJobRequest request) {
            return base.Channel.CancelScheduledJob(request);
        }
        
        public CancelScheduledJob_Response CancelScheduledJob(Credential Authentication, string jobId) {
            CancelScheduledJobRequest inValue = new CancelScheduledJobRequest();
            inValue.Body = new CancelScheduledJobRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.jobId = jobId;
            CancelScheduledJobResponse retVal = ((BriefManagerSoap)(this)).CancelScheduledJob(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        CountProcessedJobResponse BriefManagerSoap.CountProcessedJob(CountProcessedJobRequest request) {
            return base.Channel.CountProcessedJob(request);
        }
        
        public CountProcessedJob_Response CountProcessedJob(Credential Authentication, string jobId) {
            CountProcessedJobRequest inValue = new CountProcessedJobRequest();
            inValue.Body = new CountProcessedJobRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.jobId = jobId;
            CountProcessedJobResponse retVal = ((BriefManagerSoap)(this)).CountProcessedJob(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DeleteJobResponse BriefManagerSoap.DeleteJob(DeleteJobRequest request) {
            return base.Channel.DeleteJob(request);
        }
        
        public DeleteJob_Response DeleteJob(Credential Authentication, string jobId) {
            DeleteJobRequest inValue = new DeleteJobRequest();
            inValue.Body = new DeleteJobRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.jobId = jobId;
            DeleteJobResponse retVal = ((BriefManagerSoap)(this)).DeleteJob(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        IsJobProcessingResponse BriefManagerSoap.IsJobProcessing(IsJobProcessingRequest request) {
            return base.Channel.IsJobProcessing(request);
        }
        
        public IsJobProcessing_Response IsJobProcessing(Credential Authentication, string jobId) {
            IsJobProcessingRequest inValue = new IsJobProcessingRequest();
            inValue.Body = new IsJobProcessingRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.jobId = jobId;
            IsJobProcessingResponse retVal = ((BriefManagerSoap)(this)).IsJobProcessing(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetPriceListResponse BriefManagerSoap.GetPriceList(GetPriceListRequest request) {
            return base.Channel.GetPriceList(request);
        }
        
        public GetPriceList_Response GetPriceList(Credential Authentication) {
            GetPriceListRequest inValue = new GetPriceListRequest();
            inValue.Body = new GetPriceListRequestBody();
            inValue.Body.Authentication = Authentication;
            GetPriceListResponse retVal = ((BriefManagerSoap)(this)).GetPriceList(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        AddPresetResponse BriefManagerSoap.AddPreset(AddPresetRequest request) {
            return base.Channel.AddPreset(request);
        }
        
        public AddPreset_Response AddPreset(Credential Authentication, Preset Preset) {
            AddPresetRequest inValue = new AddPresetRequest();
            inValue.Body = new AddPresetRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.Preset = Preset;
            AddPresetResponse retVal = ((BriefManagerSoap)(this)).AddPreset(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DeletePresetResponse BriefManagerSoap.DeletePreset(DeletePresetRequest request) {
            return base.Channel.DeletePreset(request);
        }
        
        public DeletePreset_Response DeletePreset(Credential Authentication, string PresetId) {
            DeletePresetRequest inValue = new DeletePresetRequest();
            inValue.Body = new DeletePresetRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.PresetId = PresetId;
            DeletePresetResponse retVal = ((BriefManagerSoap)(this)).DeletePreset(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetPresetsResponse BriefManagerSoap.GetPresets(GetPresetsRequest request) {
            return base.Channel.GetPresets(request);
        }
        
        public GetPresets_Response GetPresets(Credential Authentication) {
            GetPresetsRequest inValue = new GetPresetsRequest();
            inValue.Body = new GetPresetsRequestBody();
            inValue.Body.Authentication = Authentication;
            GetPresetsResponse retVal = ((BriefManagerSoap)(this)).GetPresets(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        UpdatePresetResponse BriefManagerSoap.UpdatePreset(UpdatePresetRequest request) {
            return base.Channel.UpdatePreset(request);
        }
        
        public UpdatePreset_Response UpdatePreset(Credential Authentication, Preset Preset) {
            UpdatePresetRequest inValue = new UpdatePresetRequest();
            inValue.Body = new UpdatePresetRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.Preset = Preset;
            UpdatePresetResponse retVal = ((BriefManagerSoap)(this)).UpdatePreset(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetPresetByIdResponse BriefManagerSoap.GetPresetById(GetPresetByIdRequest request) {
            return base.Channel.GetPresetById(request);
        }
        
        public GetPresetById_Response GetPresetById(Credential Authentication, string PresetId) {
            GetPresetByIdRequest inValue = new GetPresetByIdRequest();
            inValue.Body = new GetPresetByIdRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.PresetId = PresetId;
            GetPresetByIdResponse retVal = ((BriefManagerSoap)(this)).GetPresetById(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetInvoiceByInvoiceNumberResponse BriefManagerSoap.GetInvoiceByInvoiceNumber(GetInvoiceByInvoiceNumberRequest request) {
            return base.Channel.GetInvoiceByInvoiceNumber(request);
        }
        
        public GetInvoice_Response GetInvoiceByInvoiceNumber(Credential Authentication, string InvoiceNumber) {
            GetInvoiceByInvoiceNumberRequest inValue = new GetInvoiceByInvoiceNumberRequest();
            inValue.Body = new GetInvoiceByInvoiceNumberRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.InvoiceNumber = InvoiceNumber;
            GetInvoiceByInvoiceNumberResponse retVal = ((BriefManagerSoap)(this)).GetInvoiceByInvoiceNumber(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetInvoiceByJobIdResponse BriefManagerSoap.GetInvoiceByJobId(GetInvoiceByJobIdRequest request) {
            return base.Channel.GetInvoiceByJobId(request);
        }
        
        public GetInvoice_Response GetInvoiceByJobId(Credential Authentication, string JobId) {
            GetInvoiceByJobIdRequest inValue = new GetInvoiceByJobIdRequest();
            inValue.Body = new GetInvoiceByJobIdRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.JobId = JobId;
            GetInvoiceByJobIdResponse retVal = ((BriefManagerSoap)(this)).GetInvoiceByJobId(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetInvoicesResponse BriefManagerSoap.GetInvoices(GetInvoicesRequest request) {
            return base.Channel.GetInvoices(request);
        }
        
        public GetInvoices_Response GetInvoices(Credential Authentication, System.DateTime startDate, System.DateTime endDate) {
            GetInvoicesRequest inValue = new GetInvoicesRequest();
            inValue.Body = new GetInvoicesRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.startDate = startDate;
            inValue.Body.endDate = endDate;
            GetInvoicesResponse retVal = ((BriefManagerSoap)(this)).GetInvoices(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetSignedFilesResponse BriefManagerSoap.GetSignedFiles(GetSignedFilesRequest request) {
            return base.Channel.GetSignedFiles(request);
        }
        
        public GetSignedFiles_Response GetSignedFiles(Credential Authentication, string JobId, bool Compressed) {
            GetSignedFilesRequest inValue = new GetSignedFilesRequest();
            inValue.Body = new GetSignedFilesRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.JobId = JobId;
            inValue.Body.Compressed = Compressed;
            GetSignedFilesResponse retVal = ((BriefManagerSoap)(this)).GetSignedFiles(inValue);
            return retVal.Body.Response;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DisableConsolidatedConsignmentResponse BriefManagerSoap.DisableConsolidatedConsignment(DisableConsolidatedConsignmentRequest request) {
            return base.Channel.DisableConsolidatedConsignment(request);
        }
        
        public DisableConsolidatedConsignment_Response DisableConsolidatedConsignment(Credential Authentication, string ConsolidatedConsignmentId) {
            DisableConsolidatedConsignmentRequest inValue = new DisableConsolidatedConsignmentRequest();
            inValue.Body = new DisableConsolidatedConsignmentRequestBody();
            inValue.Body.Authentication = Authentication;
            inValue.Body.ConsolidatedConsignmentId = ConsolidatedConsignmentId;
            DisableConsolidatedConsignmentResponse retVal = ((BriefManagerSoap)(this)).DisableConsolidatedConsignment(inValue);
            return retVal.Body.Response;
        }
    }
}
