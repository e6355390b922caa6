namespace braraVio.Outlook.Synchronisation.API.Interfaces.Models.Config.Settings
{
    /// <summary>
    /// The user's filing options, kept in the user property "FilingSettings".
    /// </summary>
    public interface IAddInSettings
    {
        bool DeleteAfterArchiving { get; set; }
        bool IsAutoPositionEnabled { get; set; }
        bool? StoreMessageAsDocument { get; set; }
        bool ShowHiddenRecords { get; set; }
    }
}
