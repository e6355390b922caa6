// Stand-in for the Confidence Center SOAP API (namespace https://api.confidence-center.de/hybrid/1.0.1/):
// the two operations that the CRM calls, CheckAuth and CreateSms, as bare message contracts whose body
// wraps the operation's parameters and whose reply wraps a Response with its Result. Only the
// elements that the stand-in reads or answers are declared; others a client sends are skipped.
using System;
using System.Runtime.Serialization;
using System.ServiceModel;

namespace ConfidenceCenter
{
    [ServiceContract(Namespace = BriefManager.Namespace)]
    public interface IBriefManager
    {
        [OperationContract(Action = BriefManager.Namespace + "CheckAuth", ReplyAction = BriefManager.Namespace + "CheckAuthResponse")]
        CheckAuthResponse CheckAuth(CheckAuthRequest request);

        [OperationContract(Action = BriefManager.Namespace + "CreateSms", ReplyAction = BriefManager.Namespace + "CreateSmsResponse")]
        CreateSmsResponse CreateSms(CreateSmsRequest request);
    }

    [MessageContract(IsWrapped = false)]
    public class CheckAuthRequest
    {
        [MessageBodyMember(Name = "CheckAuth", Namespace = BriefManager.Namespace)]
        public RequestBody Body;
    }

    [MessageContract(IsWrapped = false)]
    public class CreateSmsRequest
    {
        [MessageBodyMember(Name = "CreateSms", Namespace = BriefManager.Namespace)]
        public RequestBody Body;
    }

    [MessageContract(IsWrapped = false)]
    public class CheckAuthResponse
    {
        [MessageBodyMember(Name = "CheckAuthResponse", Namespace = BriefManager.Namespace)]
        public CheckAuthResponseBody Body;
    }

    [MessageContract(IsWrapped = false)]
    public class CreateSmsResponse
    {
        [MessageBodyMember(Name = "CreateSmsResponse", Namespace = BriefManager.Namespace)]
        public CreateSmsResponseBody Body;
    }

    [DataContract(Namespace = BriefManager.Namespace)]
    public class RequestBody
    {
        [DataMember(Order = 0)]
        public Credential Authentication;

        [DataMember(Order = 1)]
        public Options Options;
    }

    [DataContract(Namespace = BriefManager.Namespace)]
    public class CheckAuthResponseBody
    {
        [DataMember(Order = 0)]
        public CheckAuthResult Response;
    }

    [DataContract(Namespace = BriefManager.Namespace)]
    public class CreateSmsResponseBody
    {
        [DataMember(Order = 0)]
        public CreateSmsResult Response;
    }

    [DataContract(Namespace = BriefManager.Namespace)]
    public class Credential
    {
        [DataMember]
        public string Username;

        [DataMember(Order = 1)]
        public string Password;
    }

    [DataContract(Namespace = BriefManager.Namespace)]
    public class Options
    {
        [DataMember]
        public DateTime TimeToDeliver;

        [DataMember(Order = 4)]
        public bool Testmode;

        [DataMember(Order = 7)]
        public int Transport;

        [DataMember(Order = 12)]
        public Sms Sms;

        [DataMember(Order = 15)]
        public bool Approve;
    }

    [DataContract(Namespace = BriefManager.Namespace)]
    public class Sms
    {
        [DataMember]
        public string Recipient;

        [DataMember]
        public string Sender;

        [DataMember]
        public int SenderType;

        [DataMember(Order = 3)]
        public string Message;
    }

    [DataContract(Namespace = BriefManager.Namespace)]
    public class Result
    {
        [DataMember]
        public int ErrorNumber;

        [DataMember(EmitDefaultValue = false, Order = 2)]
        public string ErrorMessage;
    }

    [DataContract(Namespace = BriefManager.Namespace)]
    public class CheckAuthResult
    {
        [DataMember]
        public int Flags;

        [DataMember]
        public bool IsAccountAdministrator;

        [DataMember(Order = 3)]
        public Result Result;
    }

    [DataContract(Namespace = BriefManager.Namespace)]
    public class CreateSmsResult
    {
        [DataMember]
        public Result Result;

        [DataMember(EmitDefaultValue = false, Order = 1)]
        public string JobId;

        [DataMember(Order = 2)]
        public double Contingent;

        [DataMember(Order = 3)]
        public double Price;

        [DataMember(Order = 4)]
        public double PriceVAT;
    }
}
