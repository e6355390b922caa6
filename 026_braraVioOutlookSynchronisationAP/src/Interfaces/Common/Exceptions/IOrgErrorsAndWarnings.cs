namespace braraVio.Outlook.Synchronisation.API.Interfaces.Common.Exceptions
{
    /// <summary>
    /// An error or warning of a filing or sync run, shown to the user with its message.
    /// </summary>
    public interface IOrgErrorsAndWarnings
    {
        string Message { get; }
    }
}
