/*
 * Command contract for creating a record. Init binds it to an IRecordCreator, both handlers match
 * the EventHandler signature so they can be subscribed to change events, and Detach unhooks the
 * command.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using System;
using System.Windows.Input;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Filing
{
    public interface ICreateRecordCommand<Tgi, Tsc, Tic> : ICommand
        where Tgi : class
        where Tsc : class
        where Tic : class
    {
        void Init(IRecordCreator<Tgi, Tsc, Tic> creator);
        // Commands will also get detached by themselves...
        void OnCanCreateRecordChanged(object sender, EventArgs e);
        void OnConnectionStateChanged(object sender, EventArgs e);
        void Detach();
    }
}
