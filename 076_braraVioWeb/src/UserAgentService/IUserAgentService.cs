using System.Collections.Generic;
using System.Runtime.Serialization;
using System.ServiceModel;

namespace braraVio.Web.UserAgentService
{
    /// <summary>
    /// The contract of the outside user-agent (device detection) SOAP service that
    /// AccountController.SaveDeviceCaps asks whether a browser is a tablet or a phone: sign in with
    /// the site's account key (devicecaps license), then the named capabilities of a user agent.
    /// </summary>
    [ServiceContract(Namespace = "http://braravio.de/UserAgentService")]
    public interface IUserAgentService
    {
        /// <summary>
        /// Returns a session token (a GUID), or null or empty when the key is refused.
        /// </summary>
        [OperationContract]
        string Authenticate(string license, string password);

        [OperationContract]
        CapabilitiesResult GetCapabilities(string token, string userAgent, List<string> capabilities);
    }

    [DataContract(Namespace = "http://braravio.de/UserAgentService")]
    public enum UserAgentServiceResult
    {
        [EnumMember] Ok,
        [EnumMember] NotAuthenticated,
        [EnumMember] Failed
    }

    /// <summary>
    /// The answer of GetCapabilities: the outcome and each asked capability's value ("true"/"false").
    /// </summary>
    [DataContract(Namespace = "http://braravio.de/UserAgentService")]
    public class CapabilitiesResult
    {
        [DataMember]
        public UserAgentServiceResult Success { get; set; }

        [DataMember]
        public Dictionary<string, string> Result { get; set; }
    }
}
