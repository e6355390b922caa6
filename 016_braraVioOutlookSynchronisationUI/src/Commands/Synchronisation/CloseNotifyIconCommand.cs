/*
 * Hides the notification-area icon of the presenter passed as the parameter. The command is always
 * executable, and any other parameter is ignored.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Synchronisation;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Commands.Synchronisation;

internal sealed class CloseNotifyIconCommand : BaseCommand, ICloseNotifyIconCommand
{
    public CloseNotifyIconCommand()
    {
        CanExecuteCallback += CanExecuteSubscriber;
        ExecuteCallback += ExecuteSubscriber;
    }

    protected override bool CanExecuteSubscriber(object parameter) => true;

    private static void ExecuteSubscriber(object parameter)
    {
        if (parameter is INotifyIconPresenter presenter)
            presenter.NotifyIcon.Visible = false;
    }
}
