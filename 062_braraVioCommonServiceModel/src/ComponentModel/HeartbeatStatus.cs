/*
 * Heartbeat states. Alive and Suspended are aliases with the same values as IsAlive and Pending.
 */
namespace braraVio.Common.ServiceModel.ComponentModel
{
    /// <summary>Currently observed connection statues</summary>
    public enum HeartbeatStatus
    {
        Unknown = -1,
        IsAlive = 0,
        Broken  = 1,
        Timeout = 2,
        Pending = 3,
        Alive   = IsAlive,
        Suspended = Pending
    }
}
