/*
 * Hosts RemindUserControl in its own window. Initialize passes the tasks and services through,
 * closes the window when the control asks to close, and re-raises the control's
 * SelectedTaskChanged and TaskUpdated with the control's original sender. The window's size and
 * position are written to user settings and saved whenever it closes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using braraVio.AddOns.TaskManager.Model;
using braraVio.AddOns.TaskManager.Gui.Library.Properties;
using log4net;
using System.ComponentModel;

namespace braraVio.AddOns.TaskManager.Gui.Library
{
  /// <summary>
  /// Interaction logic for RemindWindow.xaml
  /// </summary>
  public partial class RemindWindow : Window
  {
    public EventHandler SelectedTaskChanged;

    public EventHandler TaskUpdated;

    private static ILog _logger = LogManager.GetLogger(typeof(TaskDetails));
    public RemindWindow()
    {
      InitializeComponent();
    }

    public void Initialize(IList<IAbstractTask> tasks, TaskAccessProvider taskRepository, IAlarmRepository alarmRepository, IRecordLinkService recordLinkService)
    {
      // The control must be initialized before CurrentTask is read or set, because its setter
      // checks the control's task list.
      RemindUC.Initialize(tasks, taskRepository, alarmRepository, recordLinkService);

      RemindUC.CloseRequested += delegate(object sender, EventArgs e)
      {
        this.Close();
      };

      RemindUC.SelectedTaskChanged += delegate(object sender, EventArgs e)
      {
        if (SelectedTaskChanged != null)
          SelectedTaskChanged(sender, e);
      };

      RemindUC.TaskUpdated += delegate(object sender, EventArgs e)
      {
        if (TaskUpdated != null)
          TaskUpdated(sender, e);
      };
    }

    /// <summary>
    /// Delegates to the control, so the same null and list-membership rules apply when setting.
    /// </summary>
    public IAbstractTask CurrentTask
    {
      get 
      { 
        return RemindUC.CurrentTask; 
      }
      set
      {
        RemindUC.CurrentTask = value;
      }
    }

    //called from XAML
    private void Window_Closing(object sender, CancelEventArgs e)
    {
      // Runs on every close, including the one triggered by CloseRequested. It saves the settings
      // at once.
      Settings.Default.RemindWindowGeometry = WindowGeometry.GeometryToString(this);
      Settings.Default.Save();
    }
  }
}
