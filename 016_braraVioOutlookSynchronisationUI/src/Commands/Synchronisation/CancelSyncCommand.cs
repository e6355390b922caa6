/*
 * Cancels a running synchronisation. CanExecute expects a bool and is true only for true, meaning
 * busy. Execute expects the presenter, so the two calls take different parameter types.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Synchronisation;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Commands.Synchronisation;

internal sealed class CancelSyncCommand : BaseCommand, ICancelSyncCommand
{
    public CancelSyncCommand()
    {
        CanExecuteCallback += CanExecuteSubscriber;
        ExecuteCallback += ExecuteSubscriber;
    }

    protected override bool CanExecuteSubscriber(object parameter)
    {
        return parameter is bool isBusy && isBusy;
    }

    private static void ExecuteSubscriber(object parameter)
    {
        // Any parameter that is not a presenter makes Execute do nothing.
        if (parameter is not INotifyIconPresenter presenter)
            return;

        // Request cancellation
        presenter.CancellationTokenSource.Cancel();

        // The busy flag is cleared right after the request, without waiting for the cancelled work
        // to stop.
        presenter.IsBusy = false;
    }
}
