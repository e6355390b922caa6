using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Synchronisation;
using System;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea
{
    /// <summary>
    /// Implementations own the tray icon and its menu items, so disposing the presenter is where
    /// the icon is expected to be removed from the notification area.
    /// </summary>
    public interface INotifyIconPresenter : IDisposable
    {
        /// <summary>
        /// Sets the state of the application to: <br/><br/> 
        /// ready for the user to press synchronise
        /// </summary>
        void Reset();

        /// <summary>
        /// Gets the notify icon (<see href="https://docs.microsoft.com/en-us/dotnet/api/system.windows.forms.notifyicon"/>). <br/>
        /// Set in UI (Outlook).
        /// </summary>
        NotifyIcon NotifyIcon { get; set; }

        IStartSyncCommand StartSyncCommand { get; }

        ICancelSyncCommand CancelSyncCommand { get; }

        ICloseNotifyIconCommand CloseNotifyIconCommand { get; }

        IAboutCommand AboutCommand { get; }

        /// <summary>
        /// The object type argument only stands for a non-generic completion signal, since no
        /// result type is needed.
        /// </summary>
        TaskCompletionSource<object> TaskCompletionSource { get; set; }

        bool IsBusy { get; set; }

        /// <summary>
        /// A CancellationTokenSource cannot be reset after cancellation, so each run needs a new
        /// one assigned here.
        /// </summary>
        CancellationTokenSource CancellationTokenSource { get; set; }

        ToolStripMenuItem StartMenuItem { get; set; }

        ToolStripMenuItem CancelMenuItem { get; set; }

        ToolStripMenuItem AboutMenuItem { get; set; }

        ToolStripMenuItem CloseMenuItem { get; set; }

        /// <summary>
        /// If this is assigned to NotifyIcon.Text, the .NET Framework throws for text of 64
        /// characters or more.
        /// </summary>
        string NotifyIconText { get; set; }

        string BalloonTipText { get; set; }

        int SyncedNumber { get; set; }

        int SubmittedNumber { get; set; }

        int WrongNumber { get; set; }

    }
}
