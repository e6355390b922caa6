using System;

namespace braraVio.Web.Models
{
    /// <summary>
    /// What the DetectUserAgent page detected of a browser, kept in the cache under TempId.
    /// </summary>
    public interface IUserAgentModel
    {
        Guid TempId { get; }

        string UserAgent { get; set; }

        void CopyFrom(IUserAgentModel model);
    }

    public class UserAgentModel : IUserAgentModel
    {
        public Guid TempId { get; } = Guid.NewGuid();

        public string UserAgent { get; set; }

        public void CopyFrom(IUserAgentModel model)
        {
            UserAgent = model.UserAgent;
        }
    }
}
