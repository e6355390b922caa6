namespace braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Interops
{
    /// <summary>
    /// The name under which callers use the COM release pool (ICOMPool).
    /// </summary>
    public interface IComReleasePool : ICOMPool
    {
    }
}
