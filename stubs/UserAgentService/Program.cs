// Stand-in for the outside user-agent SOAP service: hosts UserAgentServiceStandIn on the address of
// its App.config (127.0.0.1) until it is stopped.
using System;
using System.Configuration;
using System.ServiceModel;
using System.Threading;
using braraVio.Web.UserAgentService;

namespace UserAgentService
{
    public static class Program
    {
        public static void Main()
        {
            var settings = ConfigurationManager.AppSettings;
            var address = new Uri(settings["Address"]);
            var service = new UserAgentServiceStandIn(settings["AccountKey"], settings["LogFile"]);
            using (var host = new ServiceHost(service))
            {
                host.AddServiceEndpoint(typeof(IUserAgentService), new BasicHttpBinding(BasicHttpSecurityMode.None), address);
                host.Open();
                Console.WriteLine("UserAgentService listening on {0}, calls logged to {1}", address, settings["LogFile"]);
                Thread.Sleep(Timeout.Infinite);
            }
        }
    }
}
