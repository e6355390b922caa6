// Stand-in for the outside user-agent SOAP service: hosts UserAgentServiceStandIn on the address of
// its App.config (127.0.0.1) until it is stopped.
using System;
using System.Configuration;
using System.Threading;

namespace UserAgentService
{
    public static class Program
    {
        public static void Main()
        {
            var settings = ConfigurationManager.AppSettings;
            var address = new Uri(settings["Address"]);
            using (UserAgentServiceStandIn.Open(address, settings["AccountKey"], settings["LogFile"]))
            {
                Console.WriteLine("UserAgentService listening on {0}, calls logged to {1}", address, settings["LogFile"]);
                Thread.Sleep(Timeout.Infinite);
            }
        }
    }
}
