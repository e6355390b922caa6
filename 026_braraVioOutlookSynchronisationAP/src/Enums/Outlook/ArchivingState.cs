/*
 * Archiving states with alias spellings that share their values. TargetAssociated equals Completed
 * and TargetChanged equals CompletedWithWarnings, so a switch can hold only one label of each
 * pair.
 */
namespace braraVio.Outlook.Synchronisation.API.Enums.Outlook
{
    public enum ArchivingState
    {
        Pending,
        Running,
        Failed,
        Completed,
        CompletedWithWarnings,
        // The spellings that callers use for these values.
        Busy = Running,
        Successful = Completed,
        Warning = CompletedWithWarnings,
        Error = Failed,
        TargetAssociated = Completed,
        TargetChanged = CompletedWithWarnings,
    }
}
