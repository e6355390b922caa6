/*
 * Shows a list of invalid alarms given at construction and closes when its button is clicked. The
 * list becomes the window's DataContext, wrapped in an observable collection.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Media.Animation;

using braraVio.AddOns.TaskManager.Model;


namespace braraVio.AddOns.TaskManager.Gui.Library
{
    public partial class InvalidAlarmsWindow : Window
    {
        private static readonly log4net.ILog Logger = log4net.LogManager.GetLogger(typeof(TaskDetails));

        public InvalidAlarmsWindow(IList<InvalidAlarm> invalidAlarms)
        {
            InitializeComponent();
            // The ObservableCollection constructor copies the items, so later changes to the
            // passed list do not appear in the window. A null list throws ArgumentNullException
            // here.
            DataContext = new ObservableCollection<InvalidAlarm>(invalidAlarms);
        }

        private void btnClose_Click(object sender, RoutedEventArgs e)
        {
            if (Logger.IsDebugEnabled)
            {
                Logger.Debug("Entry btnClose_Click.");
            }

            try
            {
                // Closing only hides this window. Nothing is changed on the alarms.
                Close();
            }
            catch (Exception ex)
            {
                Logger.Error("btnClose_Click: Exception at cloasing InvalidAlarmsWindow", ex);
                ErrorWindow.ShowErrorWindow(ex);
            }
        }
    }
}
