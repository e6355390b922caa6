namespace braraVio.Outlook.Synchronisation.Shared.Enums.Syncing
{
    public enum SyncingType : int
    {
        /// <summary>
        /// None is zero, so a default value means no syncing.
        /// </summary>
        None = 0,
        Single = 1,
        Bulk = 2,
        // The spellings that the save module uses for these values.
        Duplicated = None,
        Differenced = Single,
        Synchronized = Bulk,
        // The spellings of the ePost filing (077): an Outlook item filed into its record, one record
        // brought to Outlook, all tables both ways.
        Download = None,
        Upload = Single,
        Sync = Bulk
    }
}
