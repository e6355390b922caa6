using System.Windows.Input;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Services.Filing
{
    /// <summary>
    /// The last search, run again when the selection changes.
    /// </summary>
    public interface ISearchMemory
    {
        ICommand LastSearchCommand { get; set; }
    }
}
