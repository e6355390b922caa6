namespace braraVio.Outlook.Synchronisation.API.Enums.Outlook
{
    /// <summary>
    /// Activity states for the add-in's status display.
    /// </summary>
    public enum ActivityState
    {
        Disconnected,
        Initializing,
        Searching,
        Idle,
        Erroneous,
    }
}
