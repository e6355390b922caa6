namespace braraVio.Web.Models
{
    /// <summary>
    /// The provider pool's status that InsightController.GetStatus gathers.
    /// </summary>
    public class OrgDataPoolStatus
    {
        public int CurrentSessions { get; set; }
    }
}
