namespace braraVio.Outlook.Synchronisation.API.Enums.Outlook
{
    /// <summary>
    /// Life cycle of an archiving job.
    /// </summary>
    public enum ArchivingState
    {
        Pending,
        Running,
        Failed,
        Completed,
        CompletedWithWarnings,
    }
}
