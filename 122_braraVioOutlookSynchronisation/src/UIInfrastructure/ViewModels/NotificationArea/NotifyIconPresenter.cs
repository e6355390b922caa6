/*
 * Drives a system-tray icon with a context menu and two commands that start and cancel a
 * synchronisation run. IsBusy is the shared state: when it changes, a fresh
 * CancellationTokenSource is created on entering the busy state, and the menu items' enabled flags
 * are posted to a captured SynchronizationContext, while the commands' CanExecute predicates read
 * the same flag. Reset prepares a run by creating a new TaskCompletionSource, marking the
 * presenter busy, showing the icon and zeroing the counters. Cancelling calls Cancel on the
 * current token source and clears the busy flag. The text and balloon-tip setters take a shared
 * lock before touching the icon.
 */
using braraVio.Outlook.Synchronisation.BusinessObjects.Models.Components;
using braraVio.Outlook.Synchronisation.Contracts.UIInfrastructure.ViewModels.NotificationArea;
using braraVio.Outlook.Synchronisation.UIInfrastructure.Commands;
using System;
using System.Diagnostics;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using System.Windows.Input;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.ViewModels.NotificationArea
{
    internal class NotifyIconPresenter : Notifier, INotifyIconPresenter, IDisposable
    {
        private string _balloonTipText;
        private string _notifyIconText;

        private bool _isBusy;

        private CancellationTokenSource _cancellationTokenSource;
        private NotifyIcon _notifyIcon;
        

        /// <summary>
        /// Captured once, from whichever thread first initialises the type; ChangeEnable posts its
        /// menu updates through it so they run on that context rather than on the caller's thread.
        /// </summary>
        private static readonly SynchronizationContext SyncContext = SynchronizationContext.Current;
        private readonly object _syncLock = new object();


        public NotifyIconPresenter(Action<object> startAction)
        {
            // Runs before the commands are assigned; this works because the menu handlers only
            // reach StartSync and CancelSync later, on a click.
            InitializeNotifyIcon();

            StartSync = new BaseCommand
            {
                CanExecuteCallback = x => !IsBusy,
                ExecuteCallback = startAction
            };

            CancelSync = new BaseCommand
            {
                CanExecuteCallback = x => IsBusy,
                ExecuteCallback = CancelSynchronization
            };
        }

        #region INotifyIconPresenter Members

        public NotifyIcon NotifyIcon { get => _notifyIcon; set => SetProperty(ref _notifyIcon, value); }

        public System.Windows.Input.ICommand StartSync { get; }

        public System.Windows.Input.ICommand CancelSync { get; }

        public TaskCompletionSource<object> TaskCompletionSource { get; set; }

        public CancellationTokenSource CancellationTokenSource
        {
            get => _cancellationTokenSource;
            set => SetProperty(ref _cancellationTokenSource, value);
        }

        public bool IsBusy
        {
            get => _isBusy;
            set
            {
                // ChangeEnable runs only when SetProperty reports a change, so setting true twice
                // creates only one token source.
                if (SetProperty(ref _isBusy, value))
                    ChangeEnable(this, value);
            }
        }

        public ToolStripMenuItem StartMenuItem { get; set; }
        public ToolStripMenuItem CancelMenuItem { get; set; }
        public ToolStripMenuItem AboutMenuItem { get; set; }
        public ToolStripMenuItem CloseMenuItem { get; set; }

        public string NotifyIconText
        {
            get => _notifyIconText;
            set
            {
                lock (_syncLock)
                {
                    // The tray icon's own text is written only when the stored value actually
                    // changed.
                    if (SetProperty(ref _notifyIconText, value))
                        _notifyIcon.Text = _notifyIconText;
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
                    // Any non-empty value shows the balloon, even when it repeats the previous
                    // text; null or empty is stored but shows nothing.
                    _balloonTipText = value;
                    if (!string.IsNullOrEmpty(_balloonTipText))
                        ShowBalloonTip("braraVio Outlook Synchronisation", _balloonTipText, 500);
                }
            }
        }

        public int SyncedNumber { get; set; }

        public int SubmittedNumber { get; set; }

        public int WrongNumber { get; set; }

        private void InitializeNotifyIcon()
        {
            var assembly = typeof(INotifyIconPresenter).Assembly;
            var rootElement = "UIInfrastructure.Resources.Assets";
            // The resource name is the assembly name, the root folder and the file name joined by
            // dots; a null stream falls back to the system application icon.
            using (var iconStream = assembly
                              .GetManifestResourceStream($"{assembly.GetName().Name}.{rootElement}." + "TrayIco.ico"))
            {

                StartMenuItem = new ToolStripMenuItem("Synchronisation starten", null, OnStartSynchronization);
                CancelMenuItem = new ToolStripMenuItem("Synchronisation abbrechen", null, OnCancelSynchronization);
                AboutMenuItem = new ToolStripMenuItem("Über", null, OnAboutSynchronization);
                CloseMenuItem = new ToolStripMenuItem("Schließen", null, OnCloseNotifyIcon);

                // At construction IsBusy is false, so this posts Start as enabled and Cancel as
                // disabled.
                ChangeEnable(this, IsBusy);

                var setMenu = new ContextMenuStrip();
                setMenu.Items.Add(StartMenuItem);
                setMenu.Items.Add(CancelMenuItem);
                setMenu.Items.Add(new ToolStripSeparator());
                setMenu.Items.Add(AboutMenuItem);
                setMenu.Items.Add(CloseMenuItem);


                NotifyIcon = new NotifyIcon
                {
                    Icon = iconStream != null ? new System.Drawing.Icon(iconStream) : System.Drawing.SystemIcons.Application,
                    Text = @"Aktueller Status der Synchronisation",
                    ContextMenuStrip = setMenu,
                    Visible = true,
                };
            }
        }

        // Displays a balloon tip at the NotifyIcon.
        private void ShowBalloonTip(string title, string message, int timeOut = 500)
        {
            if (NotifyIcon == null) return;

            NotifyIcon.BalloonTipTitle = title;
            NotifyIcon.BalloonTipText = message;
            NotifyIcon.ShowBalloonTip(timeOut);
        }

        


        private void OnStartSynchronization(object sender, EventArgs e)
        {
            // Execute is called directly, so the CanExecute predicate is not consulted on the menu
            // path.
            StartSync.Execute(false);
        }

        private void OnCancelSynchronization(object sender, EventArgs e)
        {
            // Passes the presenter itself so the type test in CancelSynchronization matches and
            // reaches its token source.
            CancelSync.Execute(this);
        }

        // Shows an information form.
        private static void OnAboutSynchronization(object sender, EventArgs e)
        {
            // auslesen der Assembly plus Version und anzeigen in einer Messageform...
            var assVersion = " " + FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileVersion;

            var message = $"braraVio Outlook Synchronisation{assVersion}\r\n" +
                          $"© braraVio GmbH. Alle Rechte vorbehalten.";

            MessageBox.Show(message, "braraVio Outlook Synchronisation", MessageBoxButtons.OK,
                MessageBoxIcon.Asterisk);
        }

        // Hides the notification icon in system tray.
        private void OnCloseNotifyIcon(object sender, EventArgs e)
        {
            NotifyIcon.Visible = false;
        }

        private void CancelSynchronization(object obj)
        {
            // Any parameter that is not an INotifyIconPresenter ends the call without cancelling.
            if (!(obj is INotifyIconPresenter notifyIconPresenter)) return;

            // Cancels the source created when IsBusy last turned true; setting IsBusy to false
            // then re-enables Start.
            notifyIconPresenter.CancellationTokenSource.Cancel();
            IsBusy = false;
        }

        private static void ChangeEnable(INotifyIconPresenter viewModel, bool isBusy)
        {
            
            try
            {
                // Each switch to busy replaces the token source, so a later cancel affects only
                // the current run.
                if (isBusy) viewModel.CancellationTokenSource = new CancellationTokenSource();

                // Post is asynchronous, so the menu items change state after this method has
                // returned.
                SyncContext.Post(delegate
                {
                    viewModel.StartMenuItem.Enabled = !isBusy;
                    viewModel.CancelMenuItem.Enabled = isBusy;
                    
                }, null);

            }
            catch (Exception ex)
            {
                // Failures here are only written to debug output and do not reach the caller.
                Debug.WriteLine(ex.Message);
            }
        }

        void INotifyIconPresenter.Reset()
        {
            TaskCompletionSource = new TaskCompletionSource<object>();
            IsBusy = true;
            // Brings the icon back if the Close menu item hid it earlier.
            if (!NotifyIcon.Visible) NotifyIcon.Visible = true;
            NotifyIconText = "Aktueller Status der Synchronisation";

            SyncedNumber = 0;
            SubmittedNumber = 0;
            WrongNumber = 0;
        }

        void IDisposable.Dispose()
        {
            if (NotifyIcon == null) return;
            // Hides the icon before disposing it and its image, so it leaves the tray straight
            // away.
            NotifyIcon.Visible = false;
            NotifyIcon.Icon.Dispose();
            NotifyIcon.Dispose();
        }
        #endregion
    }
}
