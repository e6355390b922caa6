/*
 * Drives the Windows Forms tray icon for synchronisation runs: the constructor builds the icon and
 * its four-item context menu, and menu clicks are routed to the injected commands. Reset, called
 * through the interface, starts a run by creating a new TaskCompletionSource, setting IsBusy,
 * replacing the CancellationTokenSource, showing the icon and zeroing the counters. Changing
 * IsBusy re-enables the Start and Cancel items on the WPF dispatcher, and setting BalloonTipText
 * pops a balloon. Dispose hides the icon and releases it.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Synchronisation;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;
using braraVio.Outlook.Synchronisation.API.Properties;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;
using System;
using System.Drawing;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using Forms = System.Windows.Forms;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.ViewModels.NotificationArea
{
    internal class NotifyIconPresenter : UIInfrastructure.Components.Notifier, INotifyIconPresenter, IDisposable
    {
        private string _balloonTipText;
        private string _notifyIconText;
        private bool _isBusy;

        private CancellationTokenSource _cancellationTokenSource;
        /// <summary>
        /// Serializes the NotifyIconText and BalloonTipText setters, which both write to the
        /// NotifyIcon.
        /// </summary>
        private readonly object _syncLock = new object();
        private Forms.NotifyIcon _notifyIcon;

        public NotifyIconPresenter(IStartSyncCommand startSyncCommand,
            ICancelSyncCommand cancelSyncCommand,
            ICloseNotifyIconCommand closeNotifyIconCommand,
            IAboutCommand aboutCommand)
        {
            StartSyncCommand = startSyncCommand;
            CancelSyncCommand = cancelSyncCommand;
            CloseNotifyIconCommand = closeNotifyIconCommand;
            AboutCommand = aboutCommand;

            // Create the notify icon and the menu items
            InitializeNotifyIcon();
        }

        public Forms.NotifyIcon NotifyIcon
        {
            get { return _notifyIcon; }
            set { SetProperty(ref _notifyIcon, value); }
        }

        public IStartSyncCommand StartSyncCommand { get; }
        public ICancelSyncCommand CancelSyncCommand { get; }
        public ICloseNotifyIconCommand CloseNotifyIconCommand { get; }
        public IAboutCommand AboutCommand { get; }

        public TaskCompletionSource<object> TaskCompletionSource { get; set; }

        public CancellationTokenSource CancellationTokenSource
        {
            get { return _cancellationTokenSource; }
            set { SetProperty(ref _cancellationTokenSource, value); }
        }

        public bool IsBusy
        {
            get { return _isBusy; }
            set
            {
                // ChangeEnable runs only when SetProperty reports a change, so setting the same
                // value twice queues no menu update.
                if (SetProperty(ref _isBusy, value))
                {
                    ChangeEnable(this, value);
                }
            }
        }

        public Forms.ToolStripMenuItem StartMenuItem { get; set; }
        public Forms.ToolStripMenuItem CancelMenuItem { get; set; }
        public Forms.ToolStripMenuItem AboutMenuItem { get; set; }
        public Forms.ToolStripMenuItem CloseMenuItem { get; set; }

        public string NotifyIconText
        {
            get => _notifyIconText;
            set
            {
                lock (_syncLock)
                {
                    // The icon's tooltip is written only when the stored text changes.
                    if (SetProperty(ref _notifyIconText, value))
                    {
                        _notifyIcon.Text = _notifyIconText;
                    }
                }
            }
        }

        public string BalloonTipText
        {
            get => _balloonTipText;
            set
            {
                lock (_syncLock)
                {
                    _balloonTipText = value;

                    // Unlike NotifyIconText, there is no change check: every non-empty assignment
                    // shows a balloon again, while null or empty just stores the value silently.
                    if (!string.IsNullOrEmpty(_balloonTipText))
                    {
                        ShowBalloonTip(ResourcesDecoder.Title, _balloonTipText);
                    }
                }
            }
        }

        public int SyncedNumber { get; set; }
        public int SubmittedNumber { get; set; }
        public int WrongNumber { get; set; }

        private void InitializeNotifyIcon()
        {
            var assembly = typeof(NotifyIconPresenter).Assembly;
            const string resourceName = "Resources.Assets";
            // For an assembly named X, the manifest resource name becomes
            // X.Resources.Assets.TrayIco.ico.
            var icoPath = assembly.GetName().Name + "." + resourceName + ".TrayIco.ico";

            // GetManifestResourceStream returns null when no such resource exists; the icon
            // assignment below then falls back to SystemIcons.Application.
            using (var icoStream = assembly.GetManifestResourceStream(icoPath))
            {
                StartMenuItem = new Forms.ToolStripMenuItem(Resources.StartSynchronization, null, OnStartSynchronization);
                CancelMenuItem = new Forms.ToolStripMenuItem(Resources.CancelSynchronization, null, OnCancelSynchronization);
                AboutMenuItem = new Forms.ToolStripMenuItem(Resources.AboutSynchronization, null, OnAboutSynchronization);
                CloseMenuItem = new Forms.ToolStripMenuItem(Resources.CloseTrayIcon, null, OnCloseNotifyIcon);

                // Runs after the menu items exist, because the queued update dereferences them;
                // with IsBusy still false, Start is enabled only if its command has an
                // ExecuteCallback and Cancel is disabled.
                ChangeEnable(this, IsBusy);

                var trayMenu = new Forms.ContextMenuStrip();
                trayMenu.Items.Add(StartMenuItem);
                trayMenu.Items.Add(CancelMenuItem);
                trayMenu.Items.Add(new Forms.ToolStripSeparator());
                trayMenu.Items.Add(AboutMenuItem);
                trayMenu.Items.Add(CloseMenuItem);

                // The icon starts hidden; Reset makes it visible when a run begins.
                NotifyIcon = new Forms.NotifyIcon
                {
                    Icon = icoStream != null ? new Icon(icoStream) : SystemIcons.Application,
                    Text = ResourcesDecoder.Initial,
                    ContextMenuStrip = trayMenu,
                    Visible = false
                };
            }
        }

        /// <summary>
        /// Does nothing when no icon exists; timeOut is passed to NotifyIcon.ShowBalloonTip in
        /// milliseconds.
        /// </summary>
        private void ShowBalloonTip(string title, string message, int timeOut = 500)
        {
            if (NotifyIcon == null)
            {
                return;
            }

            NotifyIcon.BalloonTipTitle = title;
            NotifyIcon.BalloonTipText = message;
            NotifyIcon.ShowBalloonTip(timeOut);
        }

        #region Event handlers

        private void OnStartSynchronization(object sender, EventArgs e)
        {
            // CanExecute receives the current IsBusy value, while Execute is always passed false.
            if(StartSyncCommand.CanExecute(IsBusy))
            {
                StartSyncCommand.Execute(false);
            }
        }

        private void OnCancelSynchronization(object sender, EventArgs e)
        {
            if (CancelSyncCommand.CanExecute(IsBusy))
            {
                // The presenter itself is passed as the command argument.
                CancelSyncCommand.Execute(this);
            }
        }

        private void OnAboutSynchronization(object sender, EventArgs e)
        {
            if (AboutCommand.CanExecute(null))
            {
                AboutCommand.Execute(null);
            }
        }

        private void OnCloseNotifyIcon(object sender, EventArgs e)
        {
            if (CloseNotifyIconCommand.CanExecute(null))
            {
                CloseNotifyIconCommand.Execute(this);
            }
        }

        #endregion Event handlers

        private static void ChangeEnable(INotifyIconPresenter viewModel, bool isBusy)
        {
            try
            {
                // InvokeAsync queues the menu update on the WPF application dispatcher; the catch
                // covers only failures while queuing, such as Application.Current being null, not
                // exceptions raised later inside the lambda.
                Application.Current.Dispatcher.InvokeAsync(() =>
                {
                    // For example, with isBusy true, Start is disabled and Cancel is enabled if
                    // CancelSyncCommand has an ExecuteCallback; with isBusy false, the reverse
                    // holds.
                    viewModel.StartMenuItem.Enabled = !isBusy && viewModel.StartSyncCommand.ExecuteCallback != null;
                    viewModel.CancelMenuItem.Enabled = isBusy && viewModel.CancelSyncCommand.ExecuteCallback != null;
                });
            }
            catch (Exception)
            {
            }
        }

        #region IDisposable

        void INotifyIconPresenter.Reset()
        {
            // Replaces any previous TaskCompletionSource with a new one for this run.
            TaskCompletionSource = new TaskCompletionSource<object>();
            // Setting IsBusy here goes through its setter, so the menu items are switched at the
            // same time.
            IsBusy = true;

            // cancellationToken
            CancellationTokenSource?.Dispose();
            // The old source was disposed just above, and the null-conditional call skips that on
            // the first run when none exists yet.
            CancellationTokenSource = new CancellationTokenSource();

            // Icon
            if (!NotifyIcon.Visible)
            {
                // NotifyIcon is created in the constructor, so it is dereferenced here without a
                // null check.
                NotifyIcon.Visible = true;
            }

            // Goes through the NotifyIconText setter, so the tooltip is rewritten only if it
            // differs from the initial text.
            NotifyIconText = ResourcesDecoder.Initial;
            SyncedNumber = 0;
            SubmittedNumber = 0;
            WrongNumber = 0;
        }

        void IDisposable.Dispose()
        {
            // Returns when no icon exists; otherwise the icon is hidden first, then its image and
            // the NotifyIcon are disposed.
            if (NotifyIcon == null)
                return;

            NotifyIcon.Visible = false;
            NotifyIcon.Icon.Dispose();
            NotifyIcon.Dispose();
        }

        #endregion IDisposable
    }
}
