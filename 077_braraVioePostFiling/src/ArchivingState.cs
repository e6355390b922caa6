/*
 * Lists archiving progress states, from pending and running to failed, completed, or completed
 * with warnings.
 */
namespace braraVio.ePost.Filing
{
    public enum ArchivingState
    {
        Pending,
        Running,
        Failed,
        Completed,
        CompletedWithWarnings,
    }
}
