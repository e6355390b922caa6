// Stand-in for the outside user-agent (device detection) SOAP service: signs in an account by its key
// (the one its App.config names), hands out a session token, and answers the capabilities
// "isTablet" and "isMobileDevice" of a user agent from the user agent's own words (iPad, Tablet,
// Android, Mobile, iPhone ...). Every call it takes is appended to its log file.
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.ServiceModel;
using System.Text.RegularExpressions;
using braraVio.Web.UserAgentService;

namespace UserAgentService
{
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class UserAgentServiceStandIn : IUserAgentService
    {
        private static readonly Regex _tablet = new Regex("iPad|Tablet|Kindle|Silk|PlayBook|Android(?!.*Mobile)", RegexOptions.IgnoreCase);
        private static readonly Regex _mobile = new Regex("Mobi|iPhone|iPod|iPad|Android|Windows Phone|BlackBerry|Opera Mini|Tablet|Kindle|Silk", RegexOptions.IgnoreCase);

        private readonly string _accountKey;
        private readonly string _logFile;
        private readonly ConcurrentDictionary<string, string> _tokens = new ConcurrentDictionary<string, string>();

        public UserAgentServiceStandIn(string accountKey, string logFile)
        {
            _accountKey = accountKey;
            _logFile = logFile;
        }

        /// <summary>
        /// Hosts a new service on the address (BasicHttpBinding, no security), opened.
        /// </summary>
        public static ServiceHost Open(Uri address, string accountKey, string logFile)
        {
            var host = new ServiceHost(new UserAgentServiceStandIn(accountKey, logFile));
            host.AddServiceEndpoint(typeof(IUserAgentService), new BasicHttpBinding(BasicHttpSecurityMode.None), address);
            host.Open();
            return host;
        }

        public string Authenticate(string license, string password)
        {
            Log("Authenticate", license);
            if (string.IsNullOrEmpty(license) || license != _accountKey)
                return null;
            var token = Guid.NewGuid().ToString();
            _tokens[token] = license;
            return token;
        }

        public CapabilitiesResult GetCapabilities(string token, string userAgent, List<string> capabilities)
        {
            Log("GetCapabilities", userAgent + " | " + string.Join(",", capabilities ?? new List<string>()));
            if (token == null || !_tokens.ContainsKey(token))
                return new CapabilitiesResult { Success = UserAgentServiceResult.NotAuthenticated, Result = new Dictionary<string, string>() };

            var result = new Dictionary<string, string>();
            foreach (var capability in capabilities ?? new List<string>())
            {
                switch (capability)
                {
                    case "isTablet":
                        result[capability] = _tablet.IsMatch(userAgent ?? string.Empty) ? "true" : "false";
                        break;
                    case "isMobileDevice":
                        result[capability] = _mobile.IsMatch(userAgent ?? string.Empty) ? "true" : "false";
                        break;
                }
            }
            return new CapabilitiesResult { Success = UserAgentServiceResult.Ok, Result = result };
        }

        private void Log(string operation, string arguments)
        {
            lock (_tokens)
                File.AppendAllText(_logFile, $"{DateTime.Now:s} {operation} {arguments}{Environment.NewLine}");
        }
    }
}
