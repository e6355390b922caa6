/*
 * Runs the Confidence Center SOAP client against a service process started by the test. The
 * constructor picks a free port and writes a WCF client configuration whose BriefManagerSoap
 * endpoint points at that port. It then creates an application domain that uses this file as its
 * configuration, starts ConfidenceCenter.exe under mono with the port and a messages folder, and
 * waits until the port accepts connections. Clients are created inside that domain through
 * HostedClient, so the client reads its endpoint from the written configuration. Dispose kills the
 * process, unloads the domain and deletes the folder.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Xml.Linq;
using Xunit;

namespace braraVio.CRM.ConfidenceCenter.Tests
{
    /// <summary>
    /// The COM class as a host creates it: in an application domain whose configuration names the
    /// Confidence Center endpoint, here the stand-in that the test starts on a free port.
    /// </summary>
    public sealed class ConfidenceCenterClientTests : IDisposable
    {
        private readonly string _folder = Path.Combine(Path.GetTempPath(), "confidence-" + Guid.NewGuid().ToString("N"));
        private readonly Process _service;
        private readonly AppDomain _host;

        public ConfidenceCenterClientTests()
        {
            // Binding to port 0 lets the operating system choose a free port. The listener is
            // stopped at once so the service can bind that port.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            var port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();

            Directory.CreateDirectory(_folder);
            var config = Path.Combine(_folder, "host.config");
            new XElement("configuration", new XElement("system.serviceModel", new XElement("client",
                new XElement("endpoint", new XAttribute("name", "BriefManagerSoap"), new XAttribute("address", $"http://127.0.0.1:{port}/BriefManager"),
                    new XAttribute("binding", "basicHttpBinding"), new XAttribute("contract", "ConfidenceCenterSoapService.BriefManagerSoap"))))).Save(config);
            // The client reads system.serviceModel from its own domain's configuration file, so it
            // needs a domain whose ConfigurationFile is the file written above.
            _host = AppDomain.CreateDomain("host", null, new AppDomainSetup { ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, ConfigurationFile = config });

            var service = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ConfidenceCenter.exe");
            _service = Process.Start(new ProcessStartInfo("mono", $"\"{service}\" --port {port} --messages \"{Messages}\"") { UseShellExecute = false, RedirectStandardOutput = true });
            // Tries to connect every 100 ms. After attempt 200 the exception filter no longer
            // matches, so the SocketException escapes after about 20 seconds and fails the test.
            for (var attempt = 0; ; attempt++)
            {
                try { using (new TcpClient("127.0.0.1", port)) break; }
                catch (SocketException) when (attempt < 200) { Thread.Sleep(100); }
            }
        }

        private string Messages => Path.Combine(_folder, "sms");

        /// <summary>
        /// HostedClient is a MarshalByRefObject, so this returns a proxy and every call runs in the
        /// host domain.
        /// </summary>
        private ComInterface CreateClient() => (ComInterface)_host.CreateInstanceAndUnwrap(typeof(HostedClient).Assembly.FullName, typeof(HostedClient).FullName);

        public void Dispose()
        {
            // WaitForExit after Kill makes sure the process has ended before its messages folder
            // is deleted.
            _service.Kill();
            _service.WaitForExit();
            AppDomain.Unload(_host);
            Directory.Delete(_folder, true);
        }

        [Fact]
        public void CheckAuthentication_AcceptsTheAccountAndRefusesAWrongPassword()
        {
            var client = CreateClient();

            Assert.True(client.CheckAuthentication("demo", "secret"));
            Assert.False(client.CheckAuthentication("demo", "wrong"));
        }

        [Fact]
        public void SendSms_IsKeptByTheServiceWithItsOptions()
        {
            CreateClient().SendSms("demo", "secret", "+49 170 1234567", "Termin bestätigt", SmsType.SofortSms, "CRM", new DateTime(2024, 12, 16, 10, 0, 0), true);

            var sms = XElement.Load(Directory.GetFiles(Messages).Single());
            Assert.Equal("+49 170 1234567", (string)sms.Attribute("recipient"));
            Assert.Equal("CRM", (string)sms.Attribute("sender"));
            Assert.Equal("512", (string)sms.Attribute("transport"));
            Assert.Equal("false", (string)sms.Attribute("approve"));
            Assert.Equal("Termin bestätigt", sms.Value);
        }

        [Fact]
        public void SendSms_WithAWrongPassword_ThrowsTheServicesMessage()
        {
            var client = CreateClient();

            var error = Assert.Throws<InvalidOperationException>(() => client.SendSms("demo", "wrong", "+49 170 1234567", "x", SmsType.BudgetSms, null, DateTime.Now, false));

            Assert.Contains("Authentication failed", error.Message);
            // The failed call left no messages folder behind, so the service kept no message.
            Assert.False(Directory.Exists(Messages));
        }
    }

    /// <summary>The COM class, created in the host's application domain and called across it.</summary>
    public sealed class HostedClient : MarshalByRefObject, ComInterface
    {
        /// <summary>
        /// Constructed in whichever domain creates HostedClient, which is the host domain through
        /// CreateClient.
        /// </summary>
        private readonly ComInterface _client = new ConfidenceCenterClient();

        public bool CheckAuthentication(string username, string password) => _client.CheckAuthentication(username, password);

        public void SendSms(string username, string password, string number, string message, SmsType type, string sender, DateTime timeToDeliver, bool needsApproval)
            => _client.SendSms(username, password, number, message, type, sender, timeToDeliver, needsApproval);
    }
}
