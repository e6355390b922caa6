namespace braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Feature
{
    /// <summary>
    /// The outcome of removing a user's "OutlookFavorit" feature from a record.
    /// </summary>
    public interface IDeleteResult
    {
        bool OldFeatureDeleted { get; set; }
        int OldFeatureNotFound { get; set; }
        bool NewFeatureExists { get; set; }
    }
}
