/*
 * Describes the state behind a Windows Forms notification-area icon for a sync run: start and
 * cancel commands, four menu items, tooltip and balloon text, a busy flag, cancellation and task
 * completion sources, and synced, submitted and wrong counters.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using System.Windows.Input;

namespace braraVio.Outlook.Synchronisation.Contracts.UIInfrastructure.ViewModels.NotificationArea
{
    public interface INotifyIconPresenter : IDisposable
    {
        void Reset();

        NotifyIcon NotifyIcon { get; set; }

        ICommand StartSync { get; }

        ICommand CancelSync { get; }

        TaskCompletionSource<object> TaskCompletionSource { get; set; }

        bool IsBusy { get; set; }

        CancellationTokenSource CancellationTokenSource { get; set; }

        ToolStripMenuItem StartMenuItem { get; set; }

        ToolStripMenuItem CancelMenuItem { get; set; }

        ToolStripMenuItem AboutMenuItem { get; set; }

        ToolStripMenuItem CloseMenuItem { get; set; }

        string NotifyIconText { get; set; }

        string BalloonTipText { get; set; }

        int SyncedNumber { get; set; }

        int SubmittedNumber { get; set; }

        int WrongNumber { get; set; }
    }
}
