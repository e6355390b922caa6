namespace braraVio.Web.Models
{
    /// <summary>
    /// The DeviceCaps page's post: the browser's user agent and the capabilities that its script
    /// detected, as a flat JSON object ({"touch":true,"canvas":true,...}).
    /// </summary>
    public class DeviceCapsAnalyser
    {
        public string DeviceCaps { get; set; }

        public string UserAgent { get; set; }
    }
}
