/*
 * Lets the user set a reminder for the task bound as DataContext, either as a snooze interval from
 * now or as an absolute date. On the SaveTask command it writes that time to the task's EndDate
 * and then raises SaveTaskRequested so a parent can persist the task. Initialize should run first:
 * it stores the repository and presets the date picker to the current time and the combo box to
 * Minute10.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using log4net;
using braraVio.AddOns.TaskManager.Model;

namespace braraVio.AddOns.TaskManager.Gui.Library
{
    /// <summary>
    /// Interaction logic for AlarmDetails.xaml
    /// </summary>
    public partial class AlarmDetails : UserControl
    {
        private static readonly ILog Logger = LogManager.GetLogger(typeof(TaskDetails));

        private IAlarmRepository _alarmRepository;

        public event EventHandler<EventArgs> SaveTaskRequested;

        public AlarmDetails()
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.Debug("Create AlarmDetails instance");
            }

            InitializeComponent();
        }

        public void Initialize(IAlarmRepository alarmRepository)
        {
            _alarmRepository = alarmRepository;

            dtpRemindTime.SelectedValue = DateTime.Now;
            cmbSnoozeTime.SelectedItem = SnoozeTime.Minute10;
        }

        /// <summary>
        /// Returns null when nothing is bound. Throws ApplicationException when DataContext is
        /// anything other than an IAbstractTask, so a wrong binding fails loudly instead of looking
        /// like an empty selection.
        /// </summary>
        private IAbstractTask CurrentTask
        {
            get
            {
                if (DataContext == null) { return null; }

                IAbstractTask task = DataContext as IAbstractTask;
                if (task == null)
                {
                    throw new ApplicationException(string.Format("Datacontext of TastDetails is of invalid type {0}.", DataContext.GetType()));
                }

                return task;
            }
        }

        private bool HasCurrentTask
        {
            get
            {
                return (DataContext != null);
            }
        }

        #region Commands

        // SaveTask
        private void SaveTask_CanExecute(object sender, System.Windows.Input.CanExecuteRoutedEventArgs e)
        {
            // HasCurrentTask is checked first. The && short-circuit means CurrentTask is never
            // read when DataContext is null, so the command is simply disabled.
            e.CanExecute = HasCurrentTask && CurrentTask.CanUserUpdate;
        }
        private void SaveTask_Executed(object sender, System.Windows.Input.ExecutedRoutedEventArgs e)
        {
            try
            {
                if (Logger.IsDebugEnabled)
                {
                    Logger.Debug("Reised SaveTask event");
                }

                // Whichever radio button is checked decides the source of the end date; the
                // selection handlers below check one of them automatically.
                if (rbRemindIn.IsChecked.Value)
                {
                    // Erinnerung aktiv ==> setze Enddatum
                    // Enddatum ist definiert über aktuelle Zeit plus eingestelltem Zeitintervall

                    SnoozeTime snoozeTime = (SnoozeTime)Enum.Parse(typeof(SnoozeTime), cmbSnoozeTime.SelectedValue.ToString());
                    CurrentTask.EndDate = DateTime.Now.AddMinutes((int)snoozeTime);
                }
                else
                {
                    CurrentTask.EndDate = dtpRemindTime.SelectedValue;
                }

                // The event is raised only after EndDate has been written, so subscribers save the
                // updated value. Any exception is logged and shown in ErrorWindow instead of
                // propagating, and in that case no event is raised.
                if (SaveTaskRequested != null)
                {
                    SaveTaskRequested(this, EventArgs.Empty);
                }
            }
            catch (Exception ex)
            {
                Logger.Error("Exception at reising SaveTask event", ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }
        #endregion

        private void cmbSnoozeTime_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Picking a snooze interval checks the "remind in" option, so the next save uses the
            // interval.
            rbRemindIn.IsChecked = true;
        }

        private void dtpRemindTime_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Picking a date closes the drop-down and checks the "remind on" option, so the next
            // save uses the chosen date.
            dtpRemindTime.IsDropDownOpen = false;
            rbRemindOn.IsChecked = true;
        }
    }
}
