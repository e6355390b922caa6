namespace braraVio.Outlook.Synchronisation.API.Enums.Syncing
{
    /// <summary>
    /// Whether one item or many are synced.
    /// </summary>
    public enum SyncingType
    {
        None,
        Single,
        Bulk,
    }
}
