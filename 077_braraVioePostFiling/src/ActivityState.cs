/*
 * Lists activity states, from disconnected through initializing, searching and idle to an error
 * state.
 */
namespace braraVio.ePost.Filing
{
    public enum ActivityState
    {
        Disconnected,
        Initializing,
        Searching,
        Idle,
        Erroneous,
    }
}
