// The data contracts of the Confidence Center service that the generated client and its messages
// name and that the repo lacks. Members only where this part reads or writes them (credentials,
// the SMS options and the result of a call); the other replies are kept as their bare types.
using System;
using System.Runtime.Serialization;

namespace braraVio.CRM.ConfidenceCenter.ConfidenceCenterSoapService
{
    /// <summary>
    /// Written as Username then Password, because members without an Order come before those with
    /// one. A null name or password is left out of the XML instead of being sent as an empty
    /// element.
    /// </summary>
    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class Credential
    {
        [DataMember(EmitDefaultValue = false)]
        public string Username { get; set; }

        [DataMember(EmitDefaultValue = false, Order = 1)]
        public string Password { get; set; }
    }

    /// <summary>
    /// On the wire the members follow Order: TimeToDeliver (no Order) first, then Testmode (4),
    /// Transport (7), Sms (12) and Approve (15).
    /// </summary>
    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class Options
    {
        /// <summary>
        /// IsRequired keeps this element in every serialized Options, so a caller that never sets
        /// it sends DateTime.MinValue; reading an Options without it throws.
        /// </summary>
        [DataMember(IsRequired = true)]
        public DateTime TimeToDeliver { get; set; }

        /// <summary>
        /// SendSms never sets it, so every SMS it sends carries Testmode false; being required, the
        /// false is written out, not dropped.
        /// </summary>
        [DataMember(IsRequired = true, Order = 4)]
        public bool Testmode { get; set; }

        /// <summary>
        /// SendSms fills this with its SmsType argument cast to int.
        /// </summary>
        [DataMember(IsRequired = true, Order = 7)]
        public int Transport { get; set; }

        /// <summary>
        /// A null Sms leaves the element out entirely.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 12)]
        public Sms Sms { get; set; }

        /// <summary>
        /// Always written; SendSms sets it to the opposite of its needsApproval argument, so
        /// needsApproval false gives Approve true.
        /// </summary>
        [DataMember(IsRequired = true, Order = 15)]
        public bool Approve { get; set; }
    }

    /// <summary>
    /// Recipient, Sender and SenderType carry no Order, so they are written alphabetically ahead of
    /// Message (Order 3).
    /// </summary>
    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class Sms
    {
        [DataMember(EmitDefaultValue = false)]
        public string Recipient { get; set; }

        /// <summary>
        /// Only null counts as default, so an empty sender is still written as an empty element;
        /// SendSms passes the sender through unchanged.
        /// </summary>
        [DataMember(EmitDefaultValue = false)]
        public string Sender { get; set; }

        /// <summary>
        /// Required, so 0 is written as well; SendSms sets 0 for a blank sender and 1 otherwise.
        /// </summary>
        [DataMember(IsRequired = true)]
        public int SenderType { get; set; }

        [DataMember(EmitDefaultValue = false, Order = 3)]
        public string Message { get; set; }
    }

    /// <summary>
    /// The status block that CheckAuthentication and SendSms inspect; both treat ErrorNumber 0 as
    /// success.
    /// </summary>
    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class Result
    {
        /// <summary>
        /// Marked required, so a reply whose Result lacks this element fails to deserialize instead
        /// of reading as 0.
        /// </summary>
        [DataMember(IsRequired = true)]
        public int ErrorNumber { get; set; }

        /// <summary>
        /// Null when the service sends no message; SendSms uses it as the exception text.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Order = 2)]
        public string ErrorMessage { get; set; }
    }

    /// <summary>
    /// Reply of CheckAuth; its single member holds the Result whose ErrorNumber CheckAuthentication
    /// compares with 0.
    /// </summary>
    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CheckAuth_Response
    {
        [DataMember(EmitDefaultValue = false, Order = 3)]
        public Result Result { get; set; }
    }

    /// <summary>
    /// This and the following types declare no members, so when one is read, its child elements are
    /// ignored and an empty object comes back; only the XML name and namespace take effect.
    /// </summary>
    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class AdvertisingPrice
    {
    }

    /// <summary>
    /// Sent as the Preset member of the AddPreset and UpdatePreset request bodies; a non-null
    /// instance is written as an element with no content.
    /// </summary>
    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class Preset
    {
    }

    /// <summary>
    /// Carried by the CheckRecipientForDelivery request body, where a non-null value becomes an
    /// empty element.
    /// </summary>
    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class Recipient
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class AddPreset_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class ApproveJob_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CalculateAdvertisingJobInput_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CalculateAdvertisingJob_Response
    {
    }

    /// <summary>
    /// Shared by the CalculatePriceShort and CalculatePriceInput reply bodies, so both replies read
    /// into this one empty shape.
    /// </summary>
    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CalculatePriceInput_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CalculatePrice_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CancelJob_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CancelScheduledJob_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CheckRecipientForDelivery_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CountProcessedJob_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CreateBatchJob_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CreateCircularJob_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class CreateSerialJob_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class DeleteJob_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class DeletePreset_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class DisableConsolidatedConsignment_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class EnableConsolidatedConsignment_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAllowedFaxCountries_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAllowedSmsCountriesAndCodes_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAttachmentPreview_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAttachment_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAttachments_Response
    {
    }

    /// <summary>
    /// Held by GetAvailableAttachmentMethodesResponseBody.
    /// </summary>
    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAvailableAttachmentMethods_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAvailableConvertMethods_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAvailableDeliverByMethods_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAvailableEnvelopingMethods_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAvailableJobStatusMethods_Response
    {
    }

    /// <summary>
    /// Held by GetAvailablePaperMethodesResponseBody.
    /// </summary>
    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetAvailablePaperMethods_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetConsolidatedConsignments_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetContingent_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetCostObjects_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetDocumentRecipient_Response
    {
    }

    /// <summary>
    /// Both the GetInvoiceByInvoiceNumber and the GetInvoiceByJobId reply bodies deserialize into
    /// this type.
    /// </summary>
    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetInvoice_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetInvoices_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetJobIdFromClientTransactionId_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetJobsList_Response
    {
    }

    /// <summary>
    /// Reused by the GetJobs, GetJobsByReferenceId and GetJobsToApprove reply bodies.
    /// </summary>
    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetJobs_Response
    {
    }

    /// <summary>
    /// Held by GetJobStatusResponseBody under exactly this spelling.
    /// </summary>
    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetJobstatus_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetNotifications_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetPresetById_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetPresets_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetPriceList_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetSignature_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetSignatures_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetSignedFiles_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetSupportedFileFormats_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetUserGroups_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class GetUsersInGroup_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class IsJobProcessing_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class PreviewDocumentFirstPage_Response
    {
    }

    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class PreviewDocumentRecipient_Response
    {
    }

    /// <summary>
    /// Read from UpdatePresetResponseBody; like the other reply types, it keeps nothing of the
    /// reply's content.
    /// </summary>
    [DataContract(Namespace = "https://api.confidence-center.de/hybrid/1.0.1/")]
    internal class UpdatePreset_Response
    {
    }
}
