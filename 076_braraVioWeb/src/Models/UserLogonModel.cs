using System.Collections.Generic;

namespace braraVio.Web.Models
{
    /// <summary>
    /// The login page's model: the domain and provider (OrgDb instance) to log in to, the
    /// credentials and the test mode options.
    /// </summary>
    public class UserLogonModel
    {
        public string Domain { get; set; }

        public bool IsPortalMode { get; set; }

        public bool IsTestPhone { get; set; }

        public bool IsTestTablet { get; set; }

        public string LoginName { get; set; }

        public string Password { get; set; }

        public IEnumerable<string> Providers { get; set; }

        public string SelectedProvider { get; set; }

        public string Service { get; set; }
    }
}
