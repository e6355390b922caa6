using braraVio.Web.Properties;

namespace braraVio.Web.ComponentModel
{
    /// <summary>
    /// The text shown on the login page for a reason (a session state or a "reason" argument): the
    /// resource braraVioWeb_&lt;reason&gt;, else the general server error.
    /// </summary>
    public static class ResourceHelpers
    {
        public static string GetResourceByReason(string reason) =>
            Resources.ResourceManager.GetString("braraVioWeb_" + reason, Resources.Culture) ?? Resources.Error_ServerFailed;

        public static string GetResourceByReason(WebSessionState reason) => GetResourceByReason(reason.ToString());
    }
}
