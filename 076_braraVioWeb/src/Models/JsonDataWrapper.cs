namespace braraVio.Web.Models
{
    /// <summary>
    /// A record posted by the clients to the Save actions: its JSON in Data.
    /// </summary>
    public class JsonDataWrapper
    {
        public string Data { get; set; }
    }
}
