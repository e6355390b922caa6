namespace braraVio.CRM.ConfidenceCenter.ConfidenceCenterSoapService {
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="JobStatusEnum", Namespace="https://api.confidence-center.de/hybrid/1.0.1/")]
    internal enum JobStatusEnum {
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        NoJob,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Received,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Pending,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Finished,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Failed,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Cancelled,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Approved,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Waiting,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Deleted,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        ConvertedToSingleJob,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="https://api.confidence-center.de/hybrid/1.0.1/", ConfigurationName="ConfidenceCenterSoapService.BriefManagerSoap")]
    internal interface BriefManagerSoap {
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/EnableConsolidatedConsignment", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.EnableConsolidatedConsignmentResponse EnableConsolidatedConsignment(ConfidenceCenter.ConfidenceCenterSoapService.EnableConsolidatedConsignmentRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetConsolidatedConsignments", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetConsolidatedConsignmentsResponse GetConsolidatedConsignments(ConfidenceCenter.ConfidenceCenterSoapService.GetConsolidatedConsignmentsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetNotifications", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetNotificationsResponse GetNotifications(ConfidenceCenter.ConfidenceCenterSoapService.GetNotificationsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetSignature", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetSignatureResponse GetSignature(ConfidenceCenter.ConfidenceCenterSoapService.GetSignatureRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetSignatures", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetSignaturesResponse GetSignatures(ConfidenceCenter.ConfidenceCenterSoapService.GetSignaturesRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetAllowedFaxCountries", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetAllowedFaxCountriesResponse GetAllowedFaxCountries(ConfidenceCenter.ConfidenceCenterSoapService.GetAllowedFaxCountriesRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetAllowedSmsCountriesAndCodes", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetAllowedSmsCountriesAndCodesResponse GetAllowedSmsCountriesAndCodes(ConfidenceCenter.ConfidenceCenterSoapService.GetAllowedSmsCountriesAndCodesRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/CheckAuth", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.CheckAuthResponse CheckAuth(ConfidenceCenter.ConfidenceCenterSoapService.CheckAuthRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/CreateSms", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.CreateSmsResponse CreateSms(ConfidenceCenter.ConfidenceCenterSoapService.CreateSmsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/CreateJob", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.CreateJobResponse CreateJob(ConfidenceCenter.ConfidenceCenterSoapService.CreateJobRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/CreateAdvertisingJob", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.CreateAdvertisingJobResponse CreateAdvertisingJob(ConfidenceCenter.ConfidenceCenterSoapService.CreateAdvertisingJobRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/CreateBatchJob", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.CreateBatchJobResponse CreateBatchJob(ConfidenceCenter.ConfidenceCenterSoapService.CreateBatchJobRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetJobStatus", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetJobStatusResponse GetJobStatus(ConfidenceCenter.ConfidenceCenterSoapService.GetJobStatusRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetJobIdFromClientTransactionId", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetJobIdFromClientTransactionIdResponse GetJobIdFromClientTransactionId(ConfidenceCenter.ConfidenceCenterSoapService.GetJobIdFromClientTransactionIdRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/PreviewDocumentFirstPage", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.PreviewDocumentFirstPageResponse PreviewDocumentFirstPage(ConfidenceCenter.ConfidenceCenterSoapService.PreviewDocumentFirstPageRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/PreviewDocumentRecipient", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.PreviewDocumentRecipientResponse PreviewDocumentRecipient(ConfidenceCenter.ConfidenceCenterSoapService.PreviewDocumentRecipientRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetDocumentRecipient", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetDocumentRecipientResponse GetDocumentRecipient(ConfidenceCenter.ConfidenceCenterSoapService.GetDocumentRecipientRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/CalculateAdvertisingJob", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.CalculateAdvertisingJobResponse CalculateAdvertisingJob(ConfidenceCenter.ConfidenceCenterSoapService.CalculateAdvertisingJobRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/CalculateAdvertisingJobInput", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.CalculateAdvertisingJobInputResponse CalculateAdvertisingJobInput(ConfidenceCenter.ConfidenceCenterSoapService.CalculateAdvertisingJobInputRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/CalculatePrice", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.CalculatePriceResponse CalculatePrice(ConfidenceCenter.ConfidenceCenterSoapService.CalculatePriceRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/CalculatePriceShort", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.CalculatePriceShortResponse CalculatePriceShort(ConfidenceCenter.ConfidenceCenterSoapService.CalculatePriceShortRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/CalculatePriceInput", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.CalculatePriceInputResponse CalculatePriceInput(ConfidenceCenter.ConfidenceCenterSoapService.CalculatePriceInputRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetContingent", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetContingentResponse GetContingent(ConfidenceCenter.ConfidenceCenterSoapService.GetContingentRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetAvailableEnvelopingMethods", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetAvailableEnvelopingMethodsResponse GetAvailableEnvelopingMethods(ConfidenceCenter.ConfidenceCenterSoapService.GetAvailableEnvelopingMethodsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetAvailablePaperMethodes", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetAvailablePaperMethodesResponse GetAvailablePaperMethodes(ConfidenceCenter.ConfidenceCenterSoapService.GetAvailablePaperMethodesRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetAvailableConvertMethods", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetAvailableConvertMethodsResponse GetAvailableConvertMethods(ConfidenceCenter.ConfidenceCenterSoapService.GetAvailableConvertMethodsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetSupportedFileFormats", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetSupportedFileFormatsResponse GetSupportedFileFormats(ConfidenceCenter.ConfidenceCenterSoapService.GetSupportedFileFormatsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetAvailableDeliverByMethods", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetAvailableDeliverByMethodsResponse GetAvailableDeliverByMethods(ConfidenceCenter.ConfidenceCenterSoapService.GetAvailableDeliverByMethodsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetAttachments", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetAttachmentsResponse GetAttachments(ConfidenceCenter.ConfidenceCenterSoapService.GetAttachmentsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetUserGroups", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetUserGroupsResponse GetUserGroups(ConfidenceCenter.ConfidenceCenterSoapService.GetUserGroupsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetUsersInGroup", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetUsersInGroupResponse GetUsersInGroup(ConfidenceCenter.ConfidenceCenterSoapService.GetUsersInGroupRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetCostObjects", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetCostObjectsResponse GetCostObjects(ConfidenceCenter.ConfidenceCenterSoapService.GetCostObjectsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetAttachmentPreview", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetAttachmentPreviewResponse GetAttachmentPreview(ConfidenceCenter.ConfidenceCenterSoapService.GetAttachmentPreviewRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/CreateCircularJob", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.CreateCircularJobResponse CreateCircularJob(ConfidenceCenter.ConfidenceCenterSoapService.CreateCircularJobRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/CreateSerialJob", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.CreateSerialJobResponse CreateSerialJob(ConfidenceCenter.ConfidenceCenterSoapService.CreateSerialJobRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetAttachment", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetAttachmentResponse GetAttachment(ConfidenceCenter.ConfidenceCenterSoapService.GetAttachmentRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetAvailableAttachmentMethodes", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetAvailableAttachmentMethodesResponse GetAvailableAttachmentMethodes(ConfidenceCenter.ConfidenceCenterSoapService.GetAvailableAttachmentMethodesRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetJobsList", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetJobsListResponse GetJobsList(ConfidenceCenter.ConfidenceCenterSoapService.GetJobsListRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetJobs", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetJobsResponse GetJobs(ConfidenceCenter.ConfidenceCenterSoapService.GetJobsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetJobsByReferenceId", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetJobsByReferenceIdResponse GetJobsByReferenceId(ConfidenceCenter.ConfidenceCenterSoapService.GetJobsByReferenceIdRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetAvailableJobStatusMethods", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetAvailableJobStatusMethodsResponse GetAvailableJobStatusMethods(ConfidenceCenter.ConfidenceCenterSoapService.GetAvailableJobStatusMethodsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/ApproveJob", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.ApproveJobResponse ApproveJob(ConfidenceCenter.ConfidenceCenterSoapService.ApproveJobRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/CancelJob", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.CancelJobResponse CancelJob(ConfidenceCenter.ConfidenceCenterSoapService.CancelJobRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/CheckRecipientForDelivery", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.CheckRecipientForDeliveryResponse CheckRecipientForDelivery(ConfidenceCenter.ConfidenceCenterSoapService.CheckRecipientForDeliveryRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetJobsToApprove", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetJobsToApproveResponse GetJobsToApprove(ConfidenceCenter.ConfidenceCenterSoapService.GetJobsToApproveRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/CancelScheduledJob", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.CancelScheduledJobResponse CancelScheduledJob(ConfidenceCenter.ConfidenceCenterSoapService.CancelScheduledJobRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/CountProcessedJob", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.CountProcessedJobResponse CountProcessedJob(ConfidenceCenter.ConfidenceCenterSoapService.CountProcessedJobRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/DeleteJob", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.DeleteJobResponse DeleteJob(ConfidenceCenter.ConfidenceCenterSoapService.DeleteJobRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/IsJobProcessing", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.IsJobProcessingResponse IsJobProcessing(ConfidenceCenter.ConfidenceCenterSoapService.IsJobProcessingRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetPriceList", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetPriceListResponse GetPriceList(ConfidenceCenter.ConfidenceCenterSoapService.GetPriceListRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/AddPreset", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.AddPresetResponse AddPreset(ConfidenceCenter.ConfidenceCenterSoapService.AddPresetRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/DeletePreset", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.DeletePresetResponse DeletePreset(ConfidenceCenter.ConfidenceCenterSoapService.DeletePresetRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetPresets", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetPresetsResponse GetPresets(ConfidenceCenter.ConfidenceCenterSoapService.GetPresetsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/UpdatePreset", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.UpdatePresetResponse UpdatePreset(ConfidenceCenter.ConfidenceCenterSoapService.UpdatePresetRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetPresetById", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetPresetByIdResponse GetPresetById(ConfidenceCenter.ConfidenceCenterSoapService.GetPresetByIdRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetInvoiceByInvoiceNumber", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetInvoiceByInvoiceNumberResponse GetInvoiceByInvoiceNumber(ConfidenceCenter.ConfidenceCenterSoapService.GetInvoiceByInvoiceNumberRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetInvoiceByJobId", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetInvoiceByJobIdResponse GetInvoiceByJobId(ConfidenceCenter.ConfidenceCenterSoapService.GetInvoiceByJobIdRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetInvoices", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetInvoicesResponse GetInvoices(ConfidenceCenter.ConfidenceCenterSoapService.GetInvoicesRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/GetSignedFiles", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.GetSignedFilesResponse GetSignedFiles(ConfidenceCenter.ConfidenceCenterSoapService.GetSignedFilesRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="https://api.confidence-center.de/hybrid/1.0.1/DisableConsolidatedConsignment", ReplyAction="*")]
        ConfidenceCenter.ConfidenceCenterSoapService.DisableConsolidatedConsignmentResponse DisableConsolidatedConsignment(ConfidenceCenter.ConfidenceCenterSoapService.DisableConsolidatedConsignmentRequest request);
    }
}
