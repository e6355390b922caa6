/*
 * Edits the recurrence of one task. Initialize either builds a default weekly Repeat on the task
 * or reinitialises its existing one, then binds that Repeat as DataContext and fills the interval
 * list. OK raises CreateRecurringTask with the task as sender, and Cancel drops a new Repeat or
 * resets the dirty flag of an existing one before raising CloseRequest. Initialize must run before
 * any button is used, since the handlers read the stored task.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using braraVio.AddOns.TaskManager.Model;
using System.Text.RegularExpressions;
using log4net;
using braraVio.AddOns.TaskManager.Repository;
using Telerik.Windows.Controls;


namespace braraVio.AddOns.TaskManager.Gui.Library
{
    /// <summary>
    /// Interaction logic for RepeatUserControl.xaml
    /// </summary>
    public partial class RepeatUserControl : UserControl
    {
        #region Private Members

        private ITask _task;

        #endregion
        #region Public functions
        public void Initialize(ITask task)
        {
            if (task == null)
            {
                throw new ArgumentNullException("task", "task is null");
            }
            _task = task;
            // A non-recurring task gets a fresh default even if it already holds a RepeatPeriod,
            // which discards any earlier unconfirmed settings.
            if (_task.RepeatPeriod == null || _task.IsRecurring==false)
            {
                _task.RepeatPeriod = new Repeat();
                _task.RepeatPeriod.RepeatType = RepeatType.Weekly;
                _task.RepeatPeriod.RepeatEvery = 1;
                var list = new List<DayOfWeek>();
                // The repeat weekday and end date follow the task's end date, falling back to
                // today when there is none.
                if(_task.EndDate.HasValue)
                {
                    _task.RepeatPeriod.RepeatEndDate = _task.EndDate.Value;
                    list.Add(_task.EndDate.Value.DayOfWeek);
                }
                else
                {
                    list.Add(DateTime.Today.DayOfWeek);
                    _task.RepeatPeriod.RepeatEndDate = DateTime.Today;
                }
                if (_task.StartDate.HasValue && _task.EndDate.HasValue)
                {
                    // TimeSpan.Days counts whole days and drops the remainder, so a start on the
                    // 3rd at 09:00 and an end on the 6th at 08:00 give 2, not 3.
                    _task.RepeatPeriod.DurationInDays = (_task.EndDate.Value - _task.StartDate.Value).Days;
                }
                else
                {
                    _task.RepeatPeriod.DurationInDays = 1;
                }
            
                _task.RepeatPeriod.RepeatOn.SelectedWeekdays = list;
            }
            else
            {
                _task.RepeatPeriod.Initialize();
            }
            if (_task.RepeatInfo != null)
            {
                _task.RepeatPeriod.RepeatInfo = task.RepeatInfo;
            }
            DataContext = _task.RepeatPeriod;
            RepeatEveryComboBox.ItemsSource = GetRepeatEvery();
        }

        private IEnumerable<int> GetRepeatEvery()
        {
            List<int> repeatEveryitems = new List<int>();
            // Offers the values 1 through 30, because the loop bound excludes 31.
            for (int i = 1; i < 31; i++)
                 repeatEveryitems.Add(i);
            return repeatEveryitems;
        }

        #endregion
        #region Private constants
        private static readonly ILog Logger = LogManager.GetLogger(typeof(RepeatUserControl));
        #endregion
        #region Properties


        public event EventHandler CreateRecurringTask;

        public event EventHandler CloseRequest;

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="RepeatUserControl"/> class.
        /// </summary>
        public RepeatUserControl()
        {
            InitializeComponent();
            this.Visibility = Visibility.Hidden;

        }
        #endregion

        #region Events

        private void OK_Click(object sender, RoutedEventArgs e)
        {
            if (Logger.IsDebugEnabled) Logger.DebugFormat("Called OK_Click()");
            if (CreateRecurringTask != null) CreateRecurringTask(_task, EventArgs.Empty);
            this.Visibility = Visibility.Hidden;
        }

        private void CancelButton_Click(object sender, RoutedEventArgs e)
        {
            if (Logger.IsDebugEnabled) Logger.DebugFormat("Called CancelButton_Click()");
            // For a task that was not recurring, the default Repeat built in Initialize is removed
            // again, while an existing recurrence stays attached and only its dirty flag is
            // cleared.
            if (!_task.IsRecurring)
            {
                _task.RepeatPeriod = null;
            }
            else
            {
                _task.RepeatPeriod.ResetDirtyFlag();
            }
            this.Visibility = Visibility.Hidden;
            // CloseRequest is raised after hiding, and the host editor reacts by hiding itself as
            // well.
            if (CloseRequest != null) CloseRequest(this, EventArgs.Empty);
        }

        private void TaskSettingsButton_Click(object sender, RoutedEventArgs e)
        {
            // Unlike Cancel, this raises nothing and leaves the Repeat as edited, so the user can
            // return through the host's repeat button.
            this.Visibility = Visibility.Hidden;
        }

        private void IntegerTextBox_PreviewTextInput(object sender, TextCompositionEventArgs e)
        {

            Regex regex = new Regex("^[\\d]{0,}$");
            // Checks the box's current text with the typed characters appended at the end, so any
            // non-digit input is blocked wherever the caret is.
            string newText = (sender as TextBox).Text + e.Text;
            e.Handled = !regex.IsMatch(newText);

        }

        #endregion
    }
}
