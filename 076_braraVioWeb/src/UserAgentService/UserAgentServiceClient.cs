using System.Collections.Generic;
using System.ServiceModel;
using System.ServiceModel.Channels;

namespace braraVio.Web.UserAgentService
{
    /// <summary>
    /// The client of the user-agent SOAP service (UserAgentServiceContext opens it with a
    /// BasicHttpBinding on the address of the devicecaps section).
    /// </summary>
    public class UserAgentServiceClient : ClientBase<IUserAgentService>, IUserAgentService
    {
        public UserAgentServiceClient(Binding binding, EndpointAddress remoteAddress)
            : base(binding, remoteAddress)
        {
        }

        public string Authenticate(string license, string password) => Channel.Authenticate(license, password);

        public CapabilitiesResult GetCapabilities(string token, string userAgent, List<string> capabilities) =>
            Channel.GetCapabilities(token, userAgent, capabilities);
    }
}
