// Stand-in for the Confidence Center SOAP service: hosts BriefManager with WCF's BasicHttpBinding on
// 127.0.0.1 until it is stopped.
//   mono ConfidenceCenter.exe [--port 8733] [--messages <folder>]
using System;
using System.Configuration;
using System.IO;
using System.ServiceModel;
using System.Threading;

namespace ConfidenceCenter
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            var port = 8733;
            BriefManager.MessageFolder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ConfigurationManager.AppSettings["messageFolder"] ?? "sms");
            for (var i = 0; i + 1 < args.Length; i += 2)
            {
                switch (args[i])
                {
                    case "--port": port = int.Parse(args[i + 1]); break;
                    case "--messages": BriefManager.MessageFolder = Path.GetFullPath(args[i + 1]); break;
                    default:
                        Console.Error.WriteLine("Usage: ConfidenceCenter.exe [--port <port>] [--messages <folder>]");
                        return 2;
                }
            }

            var address = new Uri($"http://127.0.0.1:{port}/BriefManager");
            using (var host = new ServiceHost(typeof(BriefManager), address))
            {
                host.AddServiceEndpoint(typeof(IBriefManager), new BasicHttpBinding { HostNameComparisonMode = HostNameComparisonMode.Exact }, string.Empty);   // Exact: only 127.0.0.1, not every interface
                host.Open();
                Console.WriteLine("Confidence Center stand-in listening on {0}, keeping messages in {1}", address, BriefManager.MessageFolder);
                Thread.Sleep(Timeout.Infinite);
            }
            return 0;
        }
    }
}
