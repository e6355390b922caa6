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
        // The spellings that callers use for these values, matched by meaning: an Outlook item
        // filed into its record (None), one record brought to Outlook (Single), all tables both
        // ways (Bulk).
        Default = None,
        Download = None,
        SyncRecords = None,
        LocalUpdate = None,
        Upload = Single,
        ReloadRecord = Single,
        Duplicates = Single,
        DownloadUpload = Bulk,
        SyncOlItems = Bulk,
        Both = Bulk,
        // The Outlook add-in's automation object (046): one table's record (Adding), all tables (Ignored).
        Adding = Single,
        Ignored = Bulk,
    }
}
