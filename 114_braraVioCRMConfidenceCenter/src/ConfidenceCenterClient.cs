/*
 * Gives COM callers two calls on the Confidence Center SOAP service: a credential check that
 * returns a flag, and an SMS send that throws when the service reports an error. Each call builds
 * its own BriefManagerSoapClient, sends the credentials with the request and disposes the client
 * when the using block ends.
 */
using System;
using System.Runtime.InteropServices;
using braraVio.CRM.ConfidenceCenter.ConfidenceCenterSoapService;

namespace braraVio.CRM.ConfidenceCenter
{
    /// <summary>
    /// The COM class behind <see cref="ComInterface"/>: checks credentials and sends SMS through the
    /// Confidence Center SOAP API. The client endpoint "ConfidenceCenterSoapService.BriefManagerSoap"
    /// comes from the host's configuration.
    /// </summary>
    [ComVisible(true)]
    [Guid("6C1A2E57-3F0B-4D8E-9A41-2B7C5E9D0F13")]
    [ProgId("braraVio.CRM.ConfidenceCenter")]
    [ClassInterface(ClassInterfaceType.None)]
    public class ConfidenceCenterClient : ComInterface
    {
        public bool CheckAuthentication(string username, string password)
        {
            using (var client = new BriefManagerSoapClient())
            {
                // Returns true only when the reply's error number is 0; any other number gives
                // false rather than an exception.
                return client.CheckAuth(new Credential { Username = username, Password = password }).Result.ErrorNumber == 0;
            }
        }

        public void SendSms(string username, string password, string number, string message, SmsType type, string sender, DateTime timeToDeliver, bool needsApproval)
        {
            // A null, empty or whitespace sender gives SenderType 0 and any other sender gives 1;
            // needsApproval true is sent as Approve false.
            var options = new Options
            {
                Sms = new Sms { Recipient = number, Message = message, Sender = sender, SenderType = string.IsNullOrWhiteSpace(sender) ? 0 : 1 },
                Transport = (int)type,
                TimeToDeliver = timeToDeliver,
                Approve = !needsApproval
            };
            using (var client = new BriefManagerSoapClient())
            {
                var result = client.CreateSms(new Credential { Username = username, Password = password }, options).Result;
                // A nonzero error number becomes an exception whose text is the service's error
                // message.
                if (result.ErrorNumber != 0) throw new InvalidOperationException(result.ErrorMessage);
            }
        }
    }
}
