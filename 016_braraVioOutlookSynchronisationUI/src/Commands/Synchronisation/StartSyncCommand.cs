/*
 * Supplies only an enabled state: true when the parameter is boolean false, meaning not busy. This
 * class attaches no execute callback.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Synchronisation;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Commands.Synchronisation;

internal sealed class StartSyncCommand : BaseCommand, IStartSyncCommand
{
    public StartSyncCommand()
    {
        CanExecuteCallback += CanExecuteSubscriber;
    }

    protected override bool CanExecuteSubscriber(object parameter) => parameter is bool isBusy && !isBusy;
}
