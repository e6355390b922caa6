/*
 * Five connection and work states. The aliases below share these values, so Ready, NothingToDo,
 * SearchCompleted and DirectStoreMode all equal Idle and cannot be told apart.
 */
namespace braraVio.Outlook.Synchronisation.API.Enums.Outlook
{
    public enum ActivityState
    {
        Disconnected,
        Initializing,
        Searching,
        Idle,
        Erroneous,
        // The spellings that callers use for these values.
        NotConnected = Disconnected,
        Connecting = Initializing,
        Preparing = Initializing,
        PreSearch = Searching,
        NothingToDo = Idle,
        Ready = Idle,
        SearchCompleted = Idle,
        Error = Erroneous,
        DirectStoreMode = Idle,
    }
}
