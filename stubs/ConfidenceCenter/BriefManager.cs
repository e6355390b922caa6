// Stand-in for the Confidence Center SOAP service: checks the credentials against the accounts of its
// configuration ("account:<user>" = password) and keeps each SMS that it is sent as one XML file in
// the message folder (setting "messageFolder" or the --messages argument); the file's name is the
// job id that the reply carries. Nothing is sent on; no price is charged.
using System;
using System.Configuration;
using System.IO;
using System.Xml.Linq;

namespace ConfidenceCenter
{
    public class BriefManager : IBriefManager
    {
        public const string Namespace = "https://api.confidence-center.de/hybrid/1.0.1/";

        /// <summary>The error number of a refused login.</summary>
        public const int AuthenticationFailed = 1001;

        public static string MessageFolder { get; set; }

        public CheckAuthResponse CheckAuth(CheckAuthRequest request)
        {
            var result = Authenticate(request.Body.Authentication);
            return new CheckAuthResponse { Body = new CheckAuthResponseBody { Response = new CheckAuthResult { Result = result } } };
        }

        public CreateSmsResponse CreateSms(CreateSmsRequest request)
        {
            var reply = new CreateSmsResult { Result = Authenticate(request.Body.Authentication) };
            var options = request.Body.Options;
            if (reply.Result.ErrorNumber == 0 && (options == null || options.Sms == null || string.IsNullOrEmpty(options.Sms.Recipient)))
            {
                reply.Result = new Result { ErrorNumber = 1002, ErrorMessage = "No SMS recipient given." };
            }
            if (reply.Result.ErrorNumber == 0)
            {
                reply.JobId = Guid.NewGuid().ToString("N");
                Directory.CreateDirectory(MessageFolder);
                new XElement("sms",
                    new XAttribute("jobId", reply.JobId),
                    new XAttribute("user", request.Body.Authentication.Username),
                    new XAttribute("recipient", options.Sms.Recipient),
                    new XAttribute("sender", options.Sms.Sender ?? string.Empty),
                    new XAttribute("senderType", options.Sms.SenderType),
                    new XAttribute("transport", options.Transport),
                    new XAttribute("timeToDeliver", options.TimeToDeliver),
                    new XAttribute("approve", options.Approve),
                    new XAttribute("testmode", options.Testmode),
                    options.Sms.Message ?? string.Empty).Save(Path.Combine(MessageFolder, reply.JobId + ".xml"));
            }
            return new CreateSmsResponse { Body = new CreateSmsResponseBody { Response = reply } };
        }

        private static Result Authenticate(Credential credential)
        {
            var password = credential == null || string.IsNullOrEmpty(credential.Username) ? null : ConfigurationManager.AppSettings["account:" + credential.Username];
            if (password == null || password != credential.Password)
            {
                return new Result { ErrorNumber = AuthenticationFailed, ErrorMessage = "Authentication failed: unknown user or wrong password." };
            }
            return new Result();
        }
    }
}
