// The message contracts of BriefManagerSoap that the generated client names and that the repo lacks
// (the rest of the generated service reference): one request and one response message per
// operation, each wrapping its body; a request body holds the operation's parameters, a response
// body the operation's reply, both in the service's namespace.
using System.Runtime.Serialization;
using System.ServiceModel;

namespace braraVio.CRM.ConfidenceCenter.ConfidenceCenterSoapService
{
    /// <summary>
    /// With IsWrapped false there is no operation wrapper: the Body field's element, named
    /// EnableConsolidatedConsignment in the service namespace, is the only child of the SOAP body.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class EnableConsolidatedConsignmentRequest
    {
        /// <summary>
        /// Name and Namespace set the element that the body is written as; Order 0 places it first,
        /// and as the only body member it is also the last.
        /// </summary>
        [MessageBodyMember(Name = "EnableConsolidatedConsignment", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public EnableConsolidatedConsignmentRequestBody Body;
    }

    /// <summary>
    /// The body's fields become child elements in Order: Authentication (0), then
    /// ConsolidatedConsignmentId (1).
    /// </summary>
    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class EnableConsolidatedConsignmentRequestBody
    {
        /// <summary>
        /// A null credential is left out of the request instead of being sent empty.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// A null id drops the element; an empty string is still sent as an empty element.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public string ConsolidatedConsignmentId;
    }

    /// <summary>
    /// The reply mirrors the request: no wrapper, and one body element named
    /// EnableConsolidatedConsignmentResponse.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class EnableConsolidatedConsignmentResponse
    {
        [MessageBodyMember(Name = "EnableConsolidatedConsignmentResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public EnableConsolidatedConsignmentResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class EnableConsolidatedConsignmentResponseBody
    {
        /// <summary>
        /// IsRequired is not set, so a reply without a Response child leaves this null instead of
        /// failing.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public EnableConsolidatedConsignment_Response Response;
    }

    /// <summary>
    /// This request sends only the credential, with no other parameters.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetConsolidatedConsignmentsRequest
    {
        [MessageBodyMember(Name = "GetConsolidatedConsignments", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetConsolidatedConsignmentsRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetConsolidatedConsignmentsRequestBody
    {
        /// <summary>
        /// As the sole field, a null credential here yields an empty GetConsolidatedConsignments
        /// element.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetConsolidatedConsignmentsResponse
    {
        /// <summary>
        /// The reply element name is the operation name plus Response, as for every reply message
        /// in this list.
        /// </summary>
        [MessageBodyMember(Name = "GetConsolidatedConsignmentsResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetConsolidatedConsignmentsResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetConsolidatedConsignmentsResponseBody
    {
        /// <summary>
        /// Reads into the member-less GetConsolidatedConsignments_Response, so none of the reply's
        /// content is kept.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetConsolidatedConsignments_Response Response;
    }

    /// <summary>
    /// GetNotifications carries a start date and an open flag beside the credential.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetNotificationsRequest
    {
        [MessageBodyMember(Name = "GetNotifications", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetNotificationsRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetNotificationsRequestBody
    {
        /// <summary>
        /// Written first, ahead of StartDate (1) and Open (2).
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// A value left at its default, DateTime.MinValue, counts as default and is omitted, so the
        /// service then receives no StartDate element at all.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public System.DateTime StartDate;

        /// <summary>
        /// False is the default for bool, so Open is only sent when true; false reaches the service
        /// as a missing element rather than as false.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 2)]
        public bool Open;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetNotificationsResponse
    {
        /// <summary>
        /// The GetNotificationsResponse element in the service namespace is read into this body.
        /// </summary>
        [MessageBodyMember(Name = "GetNotificationsResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetNotificationsResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetNotificationsResponseBody
    {
        /// <summary>
        /// Null when the reply omits the Response child; otherwise an empty
        /// GetNotifications_Response.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetNotifications_Response Response;
    }

    /// <summary>
    /// GetSignature takes nothing but the credential.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetSignatureRequest
    {
        [MessageBodyMember(Name = "GetSignature", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetSignatureRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetSignatureRequestBody
    {
        /// <summary>
        /// The only field, so the GetSignature element holds at most the two credential children,
        /// Username then Password.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetSignatureResponse
    {
        [MessageBodyMember(Name = "GetSignatureResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetSignatureResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetSignatureResponseBody
    {
        /// <summary>
        /// Being optional, a missing Response child leaves this field null instead of failing the
        /// call.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetSignature_Response Response;
    }

    /// <summary>
    /// GetSignatures narrows the query by a group id after the credential.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetSignaturesRequest
    {
        [MessageBodyMember(Name = "GetSignatures", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetSignaturesRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetSignaturesRequestBody
    {
        /// <summary>
        /// Order 0 keeps the credential ahead of GroupId in the XML.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// A null GroupId sends the request without that element; an empty string sends an empty
        /// one.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public string GroupId;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetSignaturesResponse
    {
        [MessageBodyMember(Name = "GetSignaturesResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetSignaturesResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetSignaturesResponseBody
    {
        /// <summary>
        /// Receives the reply as GetSignatures_Response, which declares no members.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetSignatures_Response Response;
    }

    /// <summary>
    /// GetAllowedFaxCountries sends only the credential.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetAllowedFaxCountriesRequest
    {
        [MessageBodyMember(Name = "GetAllowedFaxCountries", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetAllowedFaxCountriesRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAllowedFaxCountriesRequestBody
    {
        /// <summary>
        /// A null credential leaves the GetAllowedFaxCountries element empty.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetAllowedFaxCountriesResponse
    {
        [MessageBodyMember(Name = "GetAllowedFaxCountriesResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetAllowedFaxCountriesResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAllowedFaxCountriesResponseBody
    {
        /// <summary>
        /// Null when the GetAllowedFaxCountriesResponse element holds no Response child.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetAllowedFaxCountries_Response Response;
    }

    /// <summary>
    /// Same credential-only shape as the fax query, for GetAllowedSmsCountriesAndCodes.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetAllowedSmsCountriesAndCodesRequest
    {
        [MessageBodyMember(Name = "GetAllowedSmsCountriesAndCodes", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetAllowedSmsCountriesAndCodesRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAllowedSmsCountriesAndCodesRequestBody
    {
        /// <summary>
        /// Sole field of the body, and so the only possible child element.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetAllowedSmsCountriesAndCodesResponse
    {
        [MessageBodyMember(Name = "GetAllowedSmsCountriesAndCodesResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetAllowedSmsCountriesAndCodesResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAllowedSmsCountriesAndCodesResponseBody
    {
        /// <summary>
        /// The reply arrives under GetAllowedSmsCountriesAndCodesResponse and is read into a
        /// member-less type.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetAllowedSmsCountriesAndCodes_Response Response;
    }

    /// <summary>
    /// Message for the CheckAuth operation; its body holds only the credential.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class CheckAuthRequest
    {
        /// <summary>
        /// The service namespace here matches the data contract namespace of CheckAuthRequestBody,
        /// so the element and its children share one namespace.
        /// </summary>
        [MessageBodyMember(Name = "CheckAuth", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CheckAuthRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CheckAuthRequestBody
    {
        /// <summary>
        /// Username and Password go inside this element in that order, as Credential lays them out.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;
    }

    [MessageContract(IsWrapped = false)]
    internal class CheckAuthResponse
    {
        /// <summary>
        /// As with every reply here, the body member has Order 0 and is the only member.
        /// </summary>
        [MessageBodyMember(Name = "CheckAuthResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CheckAuthResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CheckAuthResponseBody
    {
        /// <summary>
        /// Holds the CheckAuth_Response whose Result carries the error number; null if the reply
        /// omits it.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public CheckAuth_Response Response;
    }

    /// <summary>
    /// Like every request here, it has a single body member, so the SOAP body holds exactly one
    /// element.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class CreateSmsRequest
    {
        /// <summary>
        /// The element is named CreateSms in the service namespace, matching the operation name.
        /// </summary>
        [MessageBodyMember(Name = "CreateSms", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CreateSmsRequestBody Body;
    }

    [MessageContract(IsWrapped = false)]
    internal class CreateSmsResponse
    {
        /// <summary>
        /// The CreateSmsResponse element is read into CreateSmsResponseBody.
        /// </summary>
        [MessageBodyMember(Name = "CreateSmsResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CreateSmsResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CreateSmsResponseBody
    {
        /// <summary>
        /// Null when the reply carries no Response child, since the member is not marked required.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public CreateSms_Response Response;
    }

    /// <summary>
    /// Every request element in this list is named after its operation, as CreateJob is here.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class CreateJobRequest
    {
        [MessageBodyMember(Name = "CreateJob", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CreateJobRequestBody Body;
    }

    [MessageContract(IsWrapped = false)]
    internal class CreateJobResponse
    {
        /// <summary>
        /// Unwrapped as well, so CreateJobResponse is the direct child of the SOAP body.
        /// </summary>
        [MessageBodyMember(Name = "CreateJobResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CreateJobResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CreateJobResponseBody
    {
        /// <summary>
        /// EmitDefaultValue false only matters when this body is written; when read, a missing
        /// Response leaves null.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public CreateJob_Response Response;
    }

    /// <summary>
    /// CreateAdvertisingJob uses the same single-member message layout as the other job-creating
    /// requests.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class CreateAdvertisingJobRequest
    {
        [MessageBodyMember(Name = "CreateAdvertisingJob", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CreateAdvertisingJobRequestBody Body;
    }

    [MessageContract(IsWrapped = false)]
    internal class CreateAdvertisingJobResponse
    {
        /// <summary>
        /// Reply element CreateAdvertisingJobResponse in the service namespace.
        /// </summary>
        [MessageBodyMember(Name = "CreateAdvertisingJobResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CreateAdvertisingJobResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CreateAdvertisingJobResponseBody
    {
        /// <summary>
        /// Read without a required check, so an empty reply body gives a null Response.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public CreateAdvertisingJob_Response Response;
    }

    /// <summary>
    /// The CreateBatchJob request, one body element named after the operation.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class CreateBatchJobRequest
    {
        [MessageBodyMember(Name = "CreateBatchJob", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CreateBatchJobRequestBody Body;
    }

    [MessageContract(IsWrapped = false)]
    internal class CreateBatchJobResponse
    {
        /// <summary>
        /// The CreateBatchJobResponse element maps onto this body.
        /// </summary>
        [MessageBodyMember(Name = "CreateBatchJobResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CreateBatchJobResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CreateBatchJobResponseBody
    {
        /// <summary>
        /// Null when CreateBatchJobResponse carries no child; otherwise an empty
        /// CreateBatchJob_Response, since that type has no members.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public CreateBatchJob_Response Response;
    }

    /// <summary>
    /// GetJobStatus request; its reply maps to the type GetJobstatus_Response.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetJobStatusRequest
    {
        [MessageBodyMember(Name = "GetJobStatus", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetJobStatusRequestBody Body;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetJobStatusResponse
    {
        /// <summary>
        /// The element name here is GetJobStatusResponse, spelled as the operation is, whatever the
        /// reply type's name.
        /// </summary>
        [MessageBodyMember(Name = "GetJobStatusResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetJobStatusResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetJobStatusResponseBody
    {
        /// <summary>
        /// The field's type name differs in case from the operation, but only the element name
        /// Response is matched on read.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetJobstatus_Response Response;
    }

    /// <summary>
    /// Request for GetJobIdFromClientTransactionId, with a single body element of that name.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetJobIdFromClientTransactionIdRequest
    {
        [MessageBodyMember(Name = "GetJobIdFromClientTransactionId", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetJobIdFromClientTransactionIdRequestBody Body;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetJobIdFromClientTransactionIdResponse
    {
        /// <summary>
        /// Reply element GetJobIdFromClientTransactionIdResponse.
        /// </summary>
        [MessageBodyMember(Name = "GetJobIdFromClientTransactionIdResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetJobIdFromClientTransactionIdResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetJobIdFromClientTransactionIdResponseBody
    {
        /// <summary>
        /// A reply without a Response element leaves this null.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetJobIdFromClientTransactionId_Response Response;
    }

    /// <summary>
    /// PreviewDocumentFirstPage request, written unwrapped as a single body element.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class PreviewDocumentFirstPageRequest
    {
        [MessageBodyMember(Name = "PreviewDocumentFirstPage", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public PreviewDocumentFirstPageRequestBody Body;
    }

    [MessageContract(IsWrapped = false)]
    internal class PreviewDocumentFirstPageResponse
    {
        /// <summary>
        /// The reply element is PreviewDocumentFirstPageResponse in the service namespace.
        /// </summary>
        [MessageBodyMember(Name = "PreviewDocumentFirstPageResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public PreviewDocumentFirstPageResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class PreviewDocumentFirstPageResponseBody
    {
        /// <summary>
        /// Read into a member-less type, so the preview content itself is not kept.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public PreviewDocumentFirstPage_Response Response;
    }

    /// <summary>
    /// PreviewDocumentRecipient request, one body element under the operation's name.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class PreviewDocumentRecipientRequest
    {
        [MessageBodyMember(Name = "PreviewDocumentRecipient", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public PreviewDocumentRecipientRequestBody Body;
    }

    [MessageContract(IsWrapped = false)]
    internal class PreviewDocumentRecipientResponse
    {
        /// <summary>
        /// Reply element PreviewDocumentRecipientResponse.
        /// </summary>
        [MessageBodyMember(Name = "PreviewDocumentRecipientResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public PreviewDocumentRecipientResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class PreviewDocumentRecipientResponseBody
    {
        /// <summary>
        /// Null if the reply has no Response child.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public PreviewDocumentRecipient_Response Response;
    }

    /// <summary>
    /// GetDocumentRecipient request, with the same single-body layout.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetDocumentRecipientRequest
    {
        [MessageBodyMember(Name = "GetDocumentRecipient", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetDocumentRecipientRequestBody Body;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetDocumentRecipientResponse
    {
        /// <summary>
        /// Reply element GetDocumentRecipientResponse.
        /// </summary>
        [MessageBodyMember(Name = "GetDocumentRecipientResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetDocumentRecipientResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetDocumentRecipientResponseBody
    {
        /// <summary>
        /// Holds an empty GetDocumentRecipient_Response when the element is present, null when it
        /// is not.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetDocumentRecipient_Response Response;
    }

    /// <summary>
    /// CalculateAdvertisingJob request.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class CalculateAdvertisingJobRequest
    {
        [MessageBodyMember(Name = "CalculateAdvertisingJob", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CalculateAdvertisingJobRequestBody Body;
    }

    [MessageContract(IsWrapped = false)]
    internal class CalculateAdvertisingJobResponse
    {
        /// <summary>
        /// Reply element CalculateAdvertisingJobResponse in the service namespace.
        /// </summary>
        [MessageBodyMember(Name = "CalculateAdvertisingJobResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CalculateAdvertisingJobResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CalculateAdvertisingJobResponseBody
    {
        /// <summary>
        /// Typed CalculateAdvertisingJob_Response, which declares no members.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public CalculateAdvertisingJob_Response Response;
    }

    /// <summary>
    /// CalculateAdvertisingJobInput request, one body element named after the operation.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class CalculateAdvertisingJobInputRequest
    {
        [MessageBodyMember(Name = "CalculateAdvertisingJobInput", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CalculateAdvertisingJobInputRequestBody Body;
    }

    [MessageContract(IsWrapped = false)]
    internal class CalculateAdvertisingJobInputResponse
    {
        /// <summary>
        /// Reply element CalculateAdvertisingJobInputResponse.
        /// </summary>
        [MessageBodyMember(Name = "CalculateAdvertisingJobInputResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CalculateAdvertisingJobInputResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CalculateAdvertisingJobInputResponseBody
    {
        /// <summary>
        /// Null when the reply lacks a Response element.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public CalculateAdvertisingJobInput_Response Response;
    }

    /// <summary>
    /// CalculatePrice request.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class CalculatePriceRequest
    {
        [MessageBodyMember(Name = "CalculatePrice", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CalculatePriceRequestBody Body;
    }

    [MessageContract(IsWrapped = false)]
    internal class CalculatePriceResponse
    {
        /// <summary>
        /// Reply element CalculatePriceResponse.
        /// </summary>
        [MessageBodyMember(Name = "CalculatePriceResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CalculatePriceResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CalculatePriceResponseBody
    {
        /// <summary>
        /// Reads the reply into CalculatePrice_Response, a type of its own, unlike the Short and
        /// Input variants, which share one.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public CalculatePrice_Response Response;
    }

    /// <summary>
    /// CalculatePriceShort request; its reply shares a type with CalculatePriceInput.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class CalculatePriceShortRequest
    {
        [MessageBodyMember(Name = "CalculatePriceShort", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CalculatePriceShortRequestBody Body;
    }

    [MessageContract(IsWrapped = false)]
    internal class CalculatePriceShortResponse
    {
        /// <summary>
        /// The element name still differs, CalculatePriceShortResponse, even though the body's
        /// Response type is shared.
        /// </summary>
        [MessageBodyMember(Name = "CalculatePriceShortResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CalculatePriceShortResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CalculatePriceShortResponseBody
    {
        /// <summary>
        /// Typed CalculatePriceInput_Response, the same type that CalculatePriceInputResponseBody
        /// uses.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public CalculatePriceInput_Response Response;
    }

    /// <summary>
    /// CalculatePriceInput request.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class CalculatePriceInputRequest
    {
        [MessageBodyMember(Name = "CalculatePriceInput", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CalculatePriceInputRequestBody Body;
    }

    [MessageContract(IsWrapped = false)]
    internal class CalculatePriceInputResponse
    {
        /// <summary>
        /// Reply element CalculatePriceInputResponse.
        /// </summary>
        [MessageBodyMember(Name = "CalculatePriceInputResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CalculatePriceInputResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CalculatePriceInputResponseBody
    {
        /// <summary>
        /// The same reply type as CalculatePriceShort; a missing Response leaves null.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public CalculatePriceInput_Response Response;
    }

    /// <summary>
    /// GetContingent sends only the credential.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetContingentRequest
    {
        [MessageBodyMember(Name = "GetContingent", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetContingentRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetContingentRequestBody
    {
        /// <summary>
        /// Sole field; a null credential leaves the GetContingent element empty.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetContingentResponse
    {
        /// <summary>
        /// Reply element GetContingentResponse.
        /// </summary>
        [MessageBodyMember(Name = "GetContingentResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetContingentResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetContingentResponseBody
    {
        /// <summary>
        /// Null when the reply omits its Response child.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetContingent_Response Response;
    }

    /// <summary>
    /// GetAvailableEnvelopingMethods, a credential-only query.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetAvailableEnvelopingMethodsRequest
    {
        [MessageBodyMember(Name = "GetAvailableEnvelopingMethods", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetAvailableEnvelopingMethodsRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAvailableEnvelopingMethodsRequestBody
    {
        /// <summary>
        /// Only the credential is sent, ordered first as in every request body here.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetAvailableEnvelopingMethodsResponse
    {
        /// <summary>
        /// Reply element GetAvailableEnvelopingMethodsResponse.
        /// </summary>
        [MessageBodyMember(Name = "GetAvailableEnvelopingMethodsResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetAvailableEnvelopingMethodsResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAvailableEnvelopingMethodsResponseBody
    {
        /// <summary>
        /// Read into a member-less type, so the listed methods are not kept.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetAvailableEnvelopingMethods_Response Response;
    }

    /// <summary>
    /// The operation and element name GetAvailablePaperMethodes is used exactly as spelled here;
    /// the service matches on it.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetAvailablePaperMethodesRequest
    {
        [MessageBodyMember(Name = "GetAvailablePaperMethodes", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetAvailablePaperMethodesRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAvailablePaperMethodesRequestBody
    {
        /// <summary>
        /// Credential-only body.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetAvailablePaperMethodesResponse
    {
        /// <summary>
        /// The reply element is GetAvailablePaperMethodesResponse, with the same spelling as the
        /// request.
        /// </summary>
        [MessageBodyMember(Name = "GetAvailablePaperMethodesResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetAvailablePaperMethodesResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAvailablePaperMethodesResponseBody
    {
        /// <summary>
        /// Typed GetAvailablePaperMethods_Response, whose name is spelled differently from the
        /// element; only the element name Response is matched.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetAvailablePaperMethods_Response Response;
    }

    /// <summary>
    /// GetAvailableConvertMethods, a credential-only query.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetAvailableConvertMethodsRequest
    {
        [MessageBodyMember(Name = "GetAvailableConvertMethods", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetAvailableConvertMethodsRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAvailableConvertMethodsRequestBody
    {
        /// <summary>
        /// Sole field of the body.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetAvailableConvertMethodsResponse
    {
        /// <summary>
        /// Reply element GetAvailableConvertMethodsResponse.
        /// </summary>
        [MessageBodyMember(Name = "GetAvailableConvertMethodsResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetAvailableConvertMethodsResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAvailableConvertMethodsResponseBody
    {
        /// <summary>
        /// Null when no Response child is present.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetAvailableConvertMethods_Response Response;
    }

    /// <summary>
    /// GetSupportedFileFormats sends only the credential.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetSupportedFileFormatsRequest
    {
        [MessageBodyMember(Name = "GetSupportedFileFormats", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetSupportedFileFormatsRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetSupportedFileFormatsRequestBody
    {
        /// <summary>
        /// A null credential sends an empty GetSupportedFileFormats element.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetSupportedFileFormatsResponse
    {
        /// <summary>
        /// Reply element GetSupportedFileFormatsResponse.
        /// </summary>
        [MessageBodyMember(Name = "GetSupportedFileFormatsResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetSupportedFileFormatsResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetSupportedFileFormatsResponseBody
    {
        /// <summary>
        /// Read into GetSupportedFileFormats_Response, which keeps no members.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetSupportedFileFormats_Response Response;
    }

    /// <summary>
    /// GetAvailableDeliverByMethods, credential only.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetAvailableDeliverByMethodsRequest
    {
        [MessageBodyMember(Name = "GetAvailableDeliverByMethods", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetAvailableDeliverByMethodsRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAvailableDeliverByMethodsRequestBody
    {
        /// <summary>
        /// Sole field, written first.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetAvailableDeliverByMethodsResponse
    {
        /// <summary>
        /// Reply element GetAvailableDeliverByMethodsResponse.
        /// </summary>
        [MessageBodyMember(Name = "GetAvailableDeliverByMethodsResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetAvailableDeliverByMethodsResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAvailableDeliverByMethodsResponseBody
    {
        /// <summary>
        /// Null if the reply omits Response.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetAvailableDeliverByMethods_Response Response;
    }

    /// <summary>
    /// GetAttachments is scoped by a group id, like GetSignatures and GetUsersInGroup.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetAttachmentsRequest
    {
        [MessageBodyMember(Name = "GetAttachments", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetAttachmentsRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAttachmentsRequestBody
    {
        /// <summary>
        /// Order 0 places the credential before GroupId.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// A null GroupId is omitted; the request then carries only the credential.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public string GroupId;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetAttachmentsResponse
    {
        /// <summary>
        /// Reply element GetAttachmentsResponse.
        /// </summary>
        [MessageBodyMember(Name = "GetAttachmentsResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetAttachmentsResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAttachmentsResponseBody
    {
        /// <summary>
        /// A missing Response child leaves this null.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetAttachments_Response Response;
    }

    /// <summary>
    /// GetUserGroups sends only the credential.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetUserGroupsRequest
    {
        [MessageBodyMember(Name = "GetUserGroups", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetUserGroupsRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetUserGroupsRequestBody
    {
        /// <summary>
        /// Sole field of the body.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetUserGroupsResponse
    {
        /// <summary>
        /// Reply element GetUserGroupsResponse.
        /// </summary>
        [MessageBodyMember(Name = "GetUserGroupsResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetUserGroupsResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetUserGroupsResponseBody
    {
        /// <summary>
        /// Read into a type without members.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetUserGroups_Response Response;
    }

    /// <summary>
    /// GetUsersInGroup names the group after the credential.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetUsersInGroupRequest
    {
        [MessageBodyMember(Name = "GetUsersInGroup", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetUsersInGroupRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetUsersInGroupRequestBody
    {
        /// <summary>
        /// Written before GroupId because of its lower Order.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// The element name is GroupId, taken from the field name since none is given; null omits
        /// it.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public string GroupId;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetUsersInGroupResponse
    {
        /// <summary>
        /// Reply element GetUsersInGroupResponse.
        /// </summary>
        [MessageBodyMember(Name = "GetUsersInGroupResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetUsersInGroupResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetUsersInGroupResponseBody
    {
        /// <summary>
        /// Null when the reply has no Response child.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetUsersInGroup_Response Response;
    }

    /// <summary>
    /// GetCostObjects also takes a group id.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetCostObjectsRequest
    {
        [MessageBodyMember(Name = "GetCostObjects", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetCostObjectsRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetCostObjectsRequestBody
    {
        /// <summary>
        /// First child of the GetCostObjects element.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// Sent only when not null; an empty string still goes out as an empty element.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public string GroupId;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetCostObjectsResponse
    {
        /// <summary>
        /// Reply element GetCostObjectsResponse.
        /// </summary>
        [MessageBodyMember(Name = "GetCostObjectsResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetCostObjectsResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetCostObjectsResponseBody
    {
        /// <summary>
        /// Read into a member-less GetCostObjects_Response.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetCostObjects_Response Response;
    }

    /// <summary>
    /// GetAttachmentPreview carries an attachment id and a first-page flag.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetAttachmentPreviewRequest
    {
        [MessageBodyMember(Name = "GetAttachmentPreview", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetAttachmentPreviewRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAttachmentPreviewRequestBody
    {
        /// <summary>
        /// Order 0, ahead of AttachmentId (1) and FirstPageOnly (2).
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// A null id drops the element from the request.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public string AttachmentId;

        /// <summary>
        /// False is the bool default and is therefore not written; only true reaches the service as
        /// an element.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 2)]
        public bool FirstPageOnly;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetAttachmentPreviewResponse
    {
        /// <summary>
        /// Reply element GetAttachmentPreviewResponse.
        /// </summary>
        [MessageBodyMember(Name = "GetAttachmentPreviewResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetAttachmentPreviewResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAttachmentPreviewResponseBody
    {
        /// <summary>
        /// Null when the reply omits its Response child.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetAttachmentPreview_Response Response;
    }

    /// <summary>
    /// CreateCircularJob combines the credential with job options, a file, a page mark and a page
    /// count.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class CreateCircularJobRequest
    {
        [MessageBodyMember(Name = "CreateCircularJob", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CreateCircularJobRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CreateCircularJobRequestBody
    {
        /// <summary>
        /// Written first, followed by Options, File, PageMark and PageCount in Order 1 to 4.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// The same Options contract that SendSms fills for an SMS; inside it, TimeToDeliver,
        /// Testmode, Transport and Approve are required and always written.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public Options Options;

        /// <summary>
        /// A null File is left out of the request.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 2)]
        public File File;

        /// <summary>
        /// Null omits the element; an empty string is sent as an empty element.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 3)]
        public string PageMark;

        /// <summary>
        /// EmitDefaultValue false means a PageCount of 0 is not written at all; for example, 0
        /// sends no PageCount while 3 sends a PageCount element of 3.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 4)]
        public int PageCount;
    }

    [MessageContract(IsWrapped = false)]
    internal class CreateCircularJobResponse
    {
        /// <summary>
        /// Reply element CreateCircularJobResponse.
        /// </summary>
        [MessageBodyMember(Name = "CreateCircularJobResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CreateCircularJobResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CreateCircularJobResponseBody
    {
        /// <summary>
        /// Null when the reply lacks a Response child.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public CreateCircularJob_Response Response;
    }

    /// <summary>
    /// CreateSerialJob sends options, a file and a recipient list as bytes.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class CreateSerialJobRequest
    {
        [MessageBodyMember(Name = "CreateSerialJob", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CreateSerialJobRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CreateSerialJobRequestBody
    {
        /// <summary>
        /// Order 0, before Options, File and RecipientsCSV.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// Null Options are omitted; when present they follow the member order Options declares.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public Options Options;

        /// <summary>
        /// Left out when null.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 2)]
        public File File;

        /// <summary>
        /// DataContractSerializer writes a byte array as base64 text; a null array omits the
        /// element, while an empty array is still written.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 3)]
        public byte[] RecipientsCSV;
    }

    [MessageContract(IsWrapped = false)]
    internal class CreateSerialJobResponse
    {
        /// <summary>
        /// Reply element CreateSerialJobResponse.
        /// </summary>
        [MessageBodyMember(Name = "CreateSerialJobResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CreateSerialJobResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CreateSerialJobResponseBody
    {
        /// <summary>
        /// Read into a member-less CreateSerialJob_Response; null when absent.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public CreateSerialJob_Response Response;
    }

    /// <summary>
    /// GetAttachment takes a single attachment id after the credential.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetAttachmentRequest
    {
        [MessageBodyMember(Name = "GetAttachment", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetAttachmentRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAttachmentRequestBody
    {
        /// <summary>
        /// First child element.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// A null id is omitted.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public string AttachmentId;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetAttachmentResponse
    {
        /// <summary>
        /// Reply element GetAttachmentResponse.
        /// </summary>
        [MessageBodyMember(Name = "GetAttachmentResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetAttachmentResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAttachmentResponseBody
    {
        /// <summary>
        /// Null when no Response child is present.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetAttachment_Response Response;
    }

    /// <summary>
    /// The request name GetAvailableAttachmentMethodes is used exactly as spelled here.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetAvailableAttachmentMethodesRequest
    {
        [MessageBodyMember(Name = "GetAvailableAttachmentMethodes", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetAvailableAttachmentMethodesRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAvailableAttachmentMethodesRequestBody
    {
        /// <summary>
        /// Credential-only body.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetAvailableAttachmentMethodesResponse
    {
        /// <summary>
        /// Reply element GetAvailableAttachmentMethodesResponse.
        /// </summary>
        [MessageBodyMember(Name = "GetAvailableAttachmentMethodesResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetAvailableAttachmentMethodesResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAvailableAttachmentMethodesResponseBody
    {
        /// <summary>
        /// Typed GetAvailableAttachmentMethods_Response; the type name plays no part on the wire,
        /// only the element name Response does.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetAvailableAttachmentMethods_Response Response;
    }

    /// <summary>
    /// GetJobsList filters by status and a date range.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetJobsListRequest
    {
        [MessageBodyMember(Name = "GetJobsList", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetJobsListRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetJobsListRequestBody
    {
        /// <summary>
        /// Written first, before Status, StartDate and EndDate.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// A Status of 0 is the int default and is not written. For example, Status 0 with only
        /// StartDate set sends just Authentication and StartDate.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public int Status;

        /// <summary>
        /// A value left at DateTime.MinValue is omitted.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 2)]
        public System.DateTime StartDate;

        /// <summary>
        /// Omitted in the same way when left at DateTime.MinValue.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 3)]
        public System.DateTime EndDate;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetJobsListResponse
    {
        /// <summary>
        /// Reply element GetJobsListResponse.
        /// </summary>
        [MessageBodyMember(Name = "GetJobsListResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetJobsListResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetJobsListResponseBody
    {
        /// <summary>
        /// Read into a member-less GetJobsList_Response.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetJobsList_Response Response;
    }

    /// <summary>
    /// GetJobs takes the same filter fields as GetJobsList.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetJobsRequest
    {
        [MessageBodyMember(Name = "GetJobs", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetJobsRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetJobsRequestBody
    {
        /// <summary>
        /// Order 0 places it first.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// 0 is omitted, as in GetJobsList.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public int Status;

        /// <summary>
        /// Omitted when left at its default.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 2)]
        public System.DateTime StartDate;

        /// <summary>
        /// Omitted when left at its default.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 3)]
        public System.DateTime EndDate;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetJobsResponse
    {
        /// <summary>
        /// Reply element GetJobsResponse.
        /// </summary>
        [MessageBodyMember(Name = "GetJobsResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetJobsResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetJobsResponseBody
    {
        /// <summary>
        /// Uses GetJobs_Response, the type also used for GetJobsByReferenceId and GetJobsToApprove.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetJobs_Response Response;
    }

    /// <summary>
    /// GetJobsByReferenceId looks jobs up by a reference id string.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetJobsByReferenceIdRequest
    {
        [MessageBodyMember(Name = "GetJobsByReferenceId", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetJobsByReferenceIdRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetJobsByReferenceIdRequestBody
    {
        /// <summary>
        /// First child element.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// A null id is omitted from the request.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public string ReferenceId;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetJobsByReferenceIdResponse
    {
        /// <summary>
        /// Reply element GetJobsByReferenceIdResponse.
        /// </summary>
        [MessageBodyMember(Name = "GetJobsByReferenceIdResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetJobsByReferenceIdResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetJobsByReferenceIdResponseBody
    {
        /// <summary>
        /// Shares GetJobs_Response with GetJobs, so both replies read into the same empty shape.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetJobs_Response Response;
    }

    /// <summary>
    /// GetAvailableJobStatusMethods, a credential-only query.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetAvailableJobStatusMethodsRequest
    {
        [MessageBodyMember(Name = "GetAvailableJobStatusMethods", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetAvailableJobStatusMethodsRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAvailableJobStatusMethodsRequestBody
    {
        /// <summary>
        /// Sole field of the body.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetAvailableJobStatusMethodsResponse
    {
        /// <summary>
        /// Reply element GetAvailableJobStatusMethodsResponse.
        /// </summary>
        [MessageBodyMember(Name = "GetAvailableJobStatusMethodsResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetAvailableJobStatusMethodsResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAvailableJobStatusMethodsResponseBody
    {
        /// <summary>
        /// Null when no Response child is present.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetAvailableJobStatusMethods_Response Response;
    }

    /// <summary>
    /// ApproveJob names its job with a field spelled jobId.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class ApproveJobRequest
    {
        [MessageBodyMember(Name = "ApproveJob", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public ApproveJobRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class ApproveJobRequestBody
    {
        /// <summary>
        /// Written first, ahead of jobId.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// Without a Name on the DataMember, the element name is the field name, so this is sent as
        /// jobId, not JobId; XML names are case-sensitive.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public string jobId;
    }

    [MessageContract(IsWrapped = false)]
    internal class ApproveJobResponse
    {
        /// <summary>
        /// Reply element ApproveJobResponse.
        /// </summary>
        [MessageBodyMember(Name = "ApproveJobResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public ApproveJobResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class ApproveJobResponseBody
    {
        /// <summary>
        /// Null when the reply omits Response.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public ApproveJob_Response Response;
    }

    /// <summary>
    /// CancelJob, unlike ApproveJob, spells its id field JobId.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class CancelJobRequest
    {
        [MessageBodyMember(Name = "CancelJob", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CancelJobRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CancelJobRequestBody
    {
        /// <summary>
        /// Order 0 places it first.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// Sent as a JobId element; a null value omits it.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public string JobId;
    }

    [MessageContract(IsWrapped = false)]
    internal class CancelJobResponse
    {
        /// <summary>
        /// Reply element CancelJobResponse.
        /// </summary>
        [MessageBodyMember(Name = "CancelJobResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CancelJobResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CancelJobResponseBody
    {
        /// <summary>
        /// Read into a member-less CancelJob_Response.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public CancelJob_Response Response;
    }

    /// <summary>
    /// CheckRecipientForDelivery sends a Recipient after the credential.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class CheckRecipientForDeliveryRequest
    {
        [MessageBodyMember(Name = "CheckRecipientForDelivery", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CheckRecipientForDeliveryRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CheckRecipientForDeliveryRequestBody
    {
        /// <summary>
        /// First child element.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// Recipient declares no members, so a non-null value goes out as an empty Recipient
        /// element and null omits it.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public Recipient Recipient;
    }

    [MessageContract(IsWrapped = false)]
    internal class CheckRecipientForDeliveryResponse
    {
        /// <summary>
        /// Reply element CheckRecipientForDeliveryResponse.
        /// </summary>
        [MessageBodyMember(Name = "CheckRecipientForDeliveryResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CheckRecipientForDeliveryResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CheckRecipientForDeliveryResponseBody
    {
        /// <summary>
        /// Null when no Response child is present.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public CheckRecipientForDelivery_Response Response;
    }

    /// <summary>
    /// GetJobsToApprove sends only the credential.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetJobsToApproveRequest
    {
        [MessageBodyMember(Name = "GetJobsToApprove", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetJobsToApproveRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetJobsToApproveRequestBody
    {
        /// <summary>
        /// Sole field of the body.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetJobsToApproveResponse
    {
        /// <summary>
        /// Reply element GetJobsToApproveResponse.
        /// </summary>
        [MessageBodyMember(Name = "GetJobsToApproveResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetJobsToApproveResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetJobsToApproveResponseBody
    {
        /// <summary>
        /// Reuses GetJobs_Response, like GetJobs and GetJobsByReferenceId.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetJobs_Response Response;
    }

    /// <summary>
    /// CancelScheduledJob uses the lower-case jobId field, like ApproveJob.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class CancelScheduledJobRequest
    {
        [MessageBodyMember(Name = "CancelScheduledJob", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CancelScheduledJobRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CancelScheduledJobRequestBody
    {
        /// <summary>
        /// Written first.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// Sent as a jobId element; null omits it.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public string jobId;
    }

    [MessageContract(IsWrapped = false)]
    internal class CancelScheduledJobResponse
    {
        /// <summary>
        /// Reply element CancelScheduledJobResponse.
        /// </summary>
        [MessageBodyMember(Name = "CancelScheduledJobResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CancelScheduledJobResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CancelScheduledJobResponseBody
    {
        /// <summary>
        /// Null if the reply lacks Response.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public CancelScheduledJob_Response Response;
    }

    /// <summary>
    /// CountProcessedJob also sends a lower-case jobId.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class CountProcessedJobRequest
    {
        [MessageBodyMember(Name = "CountProcessedJob", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CountProcessedJobRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CountProcessedJobRequestBody
    {
        /// <summary>
        /// First child of CountProcessedJob.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// The element name is jobId; null omits it.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public string jobId;
    }

    [MessageContract(IsWrapped = false)]
    internal class CountProcessedJobResponse
    {
        /// <summary>
        /// Reply element CountProcessedJobResponse.
        /// </summary>
        [MessageBodyMember(Name = "CountProcessedJobResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public CountProcessedJobResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CountProcessedJobResponseBody
    {
        /// <summary>
        /// Read into a member-less CountProcessedJob_Response.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public CountProcessedJob_Response Response;
    }

    /// <summary>
    /// DeleteJob, again with a lower-case jobId.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class DeleteJobRequest
    {
        [MessageBodyMember(Name = "DeleteJob", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public DeleteJobRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class DeleteJobRequestBody
    {
        /// <summary>
        /// Written first.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// Sent as jobId when not null.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public string jobId;
    }

    [MessageContract(IsWrapped = false)]
    internal class DeleteJobResponse
    {
        /// <summary>
        /// Reply element DeleteJobResponse.
        /// </summary>
        [MessageBodyMember(Name = "DeleteJobResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public DeleteJobResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class DeleteJobResponseBody
    {
        /// <summary>
        /// Null when the reply omits its Response child.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public DeleteJob_Response Response;
    }

    /// <summary>
    /// IsJobProcessing sends a lower-case jobId after the credential.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class IsJobProcessingRequest
    {
        [MessageBodyMember(Name = "IsJobProcessing", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public IsJobProcessingRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class IsJobProcessingRequestBody
    {
        /// <summary>
        /// Order 0 places it first.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// Omitted when null.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public string jobId;
    }

    [MessageContract(IsWrapped = false)]
    internal class IsJobProcessingResponse
    {
        /// <summary>
        /// Reply element IsJobProcessingResponse.
        /// </summary>
        [MessageBodyMember(Name = "IsJobProcessingResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public IsJobProcessingResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class IsJobProcessingResponseBody
    {
        /// <summary>
        /// Read into IsJobProcessing_Response, which keeps no members, so no processing flag is
        /// read back.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public IsJobProcessing_Response Response;
    }

    /// <summary>
    /// GetPriceList sends only the credential.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetPriceListRequest
    {
        [MessageBodyMember(Name = "GetPriceList", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetPriceListRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetPriceListRequestBody
    {
        /// <summary>
        /// Sole field of the body.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetPriceListResponse
    {
        /// <summary>
        /// Reply element GetPriceListResponse.
        /// </summary>
        [MessageBodyMember(Name = "GetPriceListResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetPriceListResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetPriceListResponseBody
    {
        /// <summary>
        /// Null when no Response child is present.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetPriceList_Response Response;
    }

    /// <summary>
    /// AddPreset sends a Preset after the credential.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class AddPresetRequest
    {
        [MessageBodyMember(Name = "AddPreset", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public AddPresetRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class AddPresetRequestBody
    {
        /// <summary>
        /// First child element.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// An empty element when set, omitted when null, because Preset declares no members.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public Preset Preset;
    }

    [MessageContract(IsWrapped = false)]
    internal class AddPresetResponse
    {
        /// <summary>
        /// Reply element AddPresetResponse.
        /// </summary>
        [MessageBodyMember(Name = "AddPresetResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public AddPresetResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class AddPresetResponseBody
    {
        /// <summary>
        /// Read into a member-less AddPreset_Response.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public AddPreset_Response Response;
    }

    /// <summary>
    /// DeletePreset names the preset by id.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class DeletePresetRequest
    {
        [MessageBodyMember(Name = "DeletePreset", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public DeletePresetRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class DeletePresetRequestBody
    {
        /// <summary>
        /// Written first.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// A null PresetId is left out of the request.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public string PresetId;
    }

    [MessageContract(IsWrapped = false)]
    internal class DeletePresetResponse
    {
        /// <summary>
        /// Reply element DeletePresetResponse.
        /// </summary>
        [MessageBodyMember(Name = "DeletePresetResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public DeletePresetResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class DeletePresetResponseBody
    {
        /// <summary>
        /// Null when the reply omits Response.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public DeletePreset_Response Response;
    }

    /// <summary>
    /// GetPresets sends only the credential.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetPresetsRequest
    {
        [MessageBodyMember(Name = "GetPresets", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetPresetsRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetPresetsRequestBody
    {
        /// <summary>
        /// Sole field of the body.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetPresetsResponse
    {
        /// <summary>
        /// Reply element GetPresetsResponse.
        /// </summary>
        [MessageBodyMember(Name = "GetPresetsResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetPresetsResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetPresetsResponseBody
    {
        /// <summary>
        /// Read into a member-less GetPresets_Response.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetPresets_Response Response;
    }

    /// <summary>
    /// UpdatePreset sends a Preset, like AddPreset.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class UpdatePresetRequest
    {
        [MessageBodyMember(Name = "UpdatePreset", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public UpdatePresetRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class UpdatePresetRequestBody
    {
        /// <summary>
        /// Order 0, before Preset.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// Written as an empty element when not null, since Preset has no members.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public Preset Preset;
    }

    [MessageContract(IsWrapped = false)]
    internal class UpdatePresetResponse
    {
        /// <summary>
        /// Reply element UpdatePresetResponse.
        /// </summary>
        [MessageBodyMember(Name = "UpdatePresetResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public UpdatePresetResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class UpdatePresetResponseBody
    {
        /// <summary>
        /// Null if no Response child is present.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public UpdatePreset_Response Response;
    }

    /// <summary>
    /// GetPresetById names the preset by id.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetPresetByIdRequest
    {
        [MessageBodyMember(Name = "GetPresetById", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetPresetByIdRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetPresetByIdRequestBody
    {
        /// <summary>
        /// First child element.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// Omitted when null.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public string PresetId;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetPresetByIdResponse
    {
        /// <summary>
        /// Reply element GetPresetByIdResponse.
        /// </summary>
        [MessageBodyMember(Name = "GetPresetByIdResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetPresetByIdResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetPresetByIdResponseBody
    {
        /// <summary>
        /// Read into a member-less GetPresetById_Response.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetPresetById_Response Response;
    }

    /// <summary>
    /// GetInvoiceByInvoiceNumber looks an invoice up by its number string.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetInvoiceByInvoiceNumberRequest
    {
        [MessageBodyMember(Name = "GetInvoiceByInvoiceNumber", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetInvoiceByInvoiceNumberRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetInvoiceByInvoiceNumberRequestBody
    {
        /// <summary>
        /// Written first.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// A null number omits the element.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public string InvoiceNumber;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetInvoiceByInvoiceNumberResponse
    {
        /// <summary>
        /// Reply element GetInvoiceByInvoiceNumberResponse.
        /// </summary>
        [MessageBodyMember(Name = "GetInvoiceByInvoiceNumberResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetInvoiceByInvoiceNumberResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetInvoiceByInvoiceNumberResponseBody
    {
        /// <summary>
        /// Shares GetInvoice_Response with GetInvoiceByJobId.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetInvoice_Response Response;
    }

    /// <summary>
    /// GetInvoiceByJobId spells its id JobId, with an upper-case J.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetInvoiceByJobIdRequest
    {
        [MessageBodyMember(Name = "GetInvoiceByJobId", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetInvoiceByJobIdRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetInvoiceByJobIdRequestBody
    {
        /// <summary>
        /// Order 0 places it first.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// Sent as a JobId element when not null.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public string JobId;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetInvoiceByJobIdResponse
    {
        /// <summary>
        /// Reply element GetInvoiceByJobIdResponse.
        /// </summary>
        [MessageBodyMember(Name = "GetInvoiceByJobIdResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetInvoiceByJobIdResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetInvoiceByJobIdResponseBody
    {
        /// <summary>
        /// The same reply type as GetInvoiceByInvoiceNumber.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetInvoice_Response Response;
    }

    /// <summary>
    /// GetInvoices filters by a date range whose fields are spelled startDate and endDate.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetInvoicesRequest
    {
        [MessageBodyMember(Name = "GetInvoices", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetInvoicesRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetInvoicesRequestBody
    {
        /// <summary>
        /// Written first, before startDate and endDate.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// Sent as a startDate element in lower camel case, taken from the field name; a
        /// DateTime.MinValue value is omitted.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public System.DateTime startDate;

        /// <summary>
        /// Sent as endDate, and likewise omitted when left at DateTime.MinValue.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 2)]
        public System.DateTime endDate;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetInvoicesResponse
    {
        /// <summary>
        /// Reply element GetInvoicesResponse.
        /// </summary>
        [MessageBodyMember(Name = "GetInvoicesResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetInvoicesResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetInvoicesResponseBody
    {
        /// <summary>
        /// Read into a member-less GetInvoices_Response.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetInvoices_Response Response;
    }

    /// <summary>
    /// GetSignedFiles takes a JobId and a compression flag.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class GetSignedFilesRequest
    {
        [MessageBodyMember(Name = "GetSignedFiles", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetSignedFilesRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetSignedFilesRequestBody
    {
        /// <summary>
        /// Order 0, ahead of JobId (1) and Compressed (2).
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// Omitted when null.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public string JobId;

        /// <summary>
        /// False is not written; only Compressed true appears in the request.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 2)]
        public bool Compressed;
    }

    [MessageContract(IsWrapped = false)]
    internal class GetSignedFilesResponse
    {
        /// <summary>
        /// Reply element GetSignedFilesResponse.
        /// </summary>
        [MessageBodyMember(Name = "GetSignedFilesResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public GetSignedFilesResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetSignedFilesResponseBody
    {
        /// <summary>
        /// Null when the reply lacks a Response child.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public GetSignedFiles_Response Response;
    }

    /// <summary>
    /// DisableConsolidatedConsignment has the same body shape as EnableConsolidatedConsignment:
    /// credential, then a consignment id.
    /// </summary>
    [MessageContract(IsWrapped = false)]
    internal class DisableConsolidatedConsignmentRequest
    {
        [MessageBodyMember(Name = "DisableConsolidatedConsignment", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public DisableConsolidatedConsignmentRequestBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class DisableConsolidatedConsignmentRequestBody
    {
        /// <summary>
        /// Written first.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public Credential Authentication;

        /// <summary>
        /// A null id is omitted; an empty string is sent as an empty element.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 1)]
        public string ConsolidatedConsignmentId;
    }

    [MessageContract(IsWrapped = false)]
    internal class DisableConsolidatedConsignmentResponse
    {
        /// <summary>
        /// Reply element DisableConsolidatedConsignmentResponse.
        /// </summary>
        [MessageBodyMember(Name = "DisableConsolidatedConsignmentResponse", Namespace = "https://api.confidence-center.de/hybrid/1.0.1/", Order = 0)]
        public DisableConsolidatedConsignmentResponseBody Body;
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class DisableConsolidatedConsignmentResponseBody
    {
        /// <summary>
        /// Read into a member-less DisableConsolidatedConsignment_Response; null when the reply
        /// omits it.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 0)]
        public DisableConsolidatedConsignment_Response Response;
    }
}
