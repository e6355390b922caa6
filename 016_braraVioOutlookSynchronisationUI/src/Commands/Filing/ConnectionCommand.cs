/*
 * Turns the filing context's connection state into a command state. CanExecute is true only while
 * the context reports IsConnected. Every ConnectionStateChanged from the context is re-raised as
 * CanExecuteChanged, so bound controls query CanExecute again.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using System;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Commands.Filing;

public sealed class ConnectionCommand : IConnectionCommand
{
    private readonly IFilingContext<Models.DTO.Serialization.SearchCategory, Models.DTO.Serialization.SearchConfiguration, Models.DTO.Serialization.ImportConfiguration, Models.DTO.Serialization.GroupInfo, Models.DTO.Results.ItemCollectionChangedEventArgs> _archiveObject;

    public event EventHandler CanExecuteChanged;

    public ConnectionCommand(IFilingContext<Models.DTO.Serialization.SearchCategory, Models.DTO.Serialization.SearchConfiguration, Models.DTO.Serialization.ImportConfiguration, Models.DTO.Serialization.GroupInfo, Models.DTO.Results.ItemCollectionChangedEventArgs> archiveObject)
    {
        _archiveObject = archiveObject;
        // The lambda is subscribed once, here in the constructor, and nothing removes it. After
        // construction every connection change reaches OnCanExecuteChanged.
        _archiveObject.ConnectionStateChanged += (sender, e) =>
        {
            OnCanExecuteChanged();
        };
    }

    /// <summary>
    /// A null parameter is accepted, because the parameter is never read.
    /// </summary>
    public bool CanExecute(object parameter) => _archiveObject.IsConnected;

    public void Execute(object parameter)
    {
    }

    private void OnCanExecuteChanged()
    {
        CanExecuteChanged?.Invoke(this, EventArgs.Empty);
    }
}
