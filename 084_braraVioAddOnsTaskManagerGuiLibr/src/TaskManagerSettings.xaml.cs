/*
 * A settings window bound to itself, whose three properties read and write private user properties
 * through an IUserPropertyRepository. When a value is missing, of the wrong type or fails to load,
 * the defaults 5, 2 and Embedded are returned. Edits in the text boxes and radio buttons are
 * written back only by SaveSettings, which OK (then closing) and Apply call; Cancel closes without
 * saving. Getter and setter errors are logged and shown in ErrorWindow instead of being thrown.
 */
using System;
using System.Windows;
using System.Windows.Input;
using System.Text.RegularExpressions;

using log4net;

using braraVio.AddOns.TaskManager.Model;
using braraVio.AddOns.TaskManager.Repository;
using braraVio.Interop.DbServer;

namespace braraVio.AddOns.TaskManager.Gui.Library
{
  /// <summary>
  /// Interaction logic for TaskManagerSettings.xaml
  /// </summary>
  public partial class TaskManagerSettings : Window
  {
    #region Fields

    private readonly IUserPropertyRepository _userPropertyRepository;
    private static readonly ILog Logger = LogManager.GetLogger(typeof(TaskManagerSettings));

    /// <summary>
    /// Keys under which the values are kept as private user properties; the getters and setters
    /// must use the same names.
    /// </summary>
    private const string PropNameTasksRefreshPeriod = "OSTM_TasksRefreshPeriod";
    private const string PropNameReminderCheckPeriod = "OSTM_ReminderCheckPeriod";
    private const string PropNameReminderLocation = "OSTM_ReminderLocation";
    private const int DefaultTasksRefreshPeriod = 5;
    private const int DefaultReminderCheckPeriod = 2;
    private const WindowLocationEnum DefaultReminderLocation = WindowLocationEnum.Embedded;
    #endregion

    /// <summary>
    /// DataContext is set to the window itself after InitializeComponent, so the XAML bindings
    /// resolve against this class's properties.
    /// </summary>
    public TaskManagerSettings(IUserPropertyRepository userPropertyRepository)
    {
      if(Logger.IsDebugEnabled)
        Logger.Debug("Create and initialize TaskManagerSettings instance");

      InitializeComponent();

      _userPropertyRepository = userPropertyRepository;

      DataContext = this;
    }

    public TaskManagerSettings(Database database)
    {
      if(Logger.IsDebugEnabled)
        Logger.Debug("Create TaskManagerSettings instance");

      InitializeComponent();

      // This constructor creates a database-backed repository from the given Database instead of
      // taking one from the caller.
      _userPropertyRepository = new DbUserPropertyRepository(database);

      DataContext = this;
    }

    /// <summary>
    /// the tasks refresh period in minutes
    /// </summary>
    public int TasksRefreshPeriod
    {
      get
      {
        try
        {
          // The "as int?" cast yields null for a missing value or one stored as another type, e.g.
          // the string "5", and the default is returned then.
          int? val = _userPropertyRepository.GetPrivateUserProperty(PropNameTasksRefreshPeriod) as int?;

          if(val != null)
            return val.Value;
          else
            return DefaultTasksRefreshPeriod;
        }
        catch(Exception ex)
        {
          Logger.Error(string.Format("Exception at getting private user property {0}: {1}", PropNameTasksRefreshPeriod, ex));
          ErrorWindow.ShowErrorWindow(ex);
          // The default is returned after the error is shown, so a failing repository still yields
          // a usable period.
          return DefaultTasksRefreshPeriod;
        }
      }
      set
      {
        try
        {
          if(Logger.IsDebugEnabled)
            Logger.Debug("Setting private user property OSTM_TasksRefreshPeriod");  // do not localize

          _userPropertyRepository.SetPrivateUserProperty(PropNameTasksRefreshPeriod, value);
        }
        catch(Exception ex)
        {
          Logger.Error(string.Format("Exception at setting private user property {0}: {1}", PropNameTasksRefreshPeriod, ex));
          ErrorWindow.ShowErrorWindow(ex);
        }
      }
    }

    /// <summary>
    /// the check reminder period in minutes
    /// </summary>
    public int ReminderCheckPeriod
    {
      get
      {
        try
        {
          int? val = _userPropertyRepository.GetPrivateUserProperty(PropNameReminderCheckPeriod) as int?;

          if(val != null)
            return val.Value;
          else
            return DefaultReminderCheckPeriod;
        }
        catch(Exception ex)
        {
          Logger.Error(string.Format("Exception at getting private user property {0}: {1}", PropNameReminderCheckPeriod, ex));
          ErrorWindow.ShowErrorWindow(ex);
          return DefaultReminderCheckPeriod;
        }
      }
      set
      {
        try
        {
          if(Logger.IsDebugEnabled)
            Logger.Debug("Setting private user property OSTM_ReminderCheckPeriod");  // do not localize

          _userPropertyRepository.SetPrivateUserProperty(PropNameReminderCheckPeriod, value);
        }
        catch(Exception ex)
        {
          Logger.Error(string.Format("Exception at setting private user property {0}: {1}", PropNameReminderCheckPeriod, ex));
          ErrorWindow.ShowErrorWindow(ex);
        }
      }
    }

    /// <summary>
    /// the location of the reminder window is dependent on its type
    /// </summary>
    public WindowLocationEnum ReminderLocation
    {
      get
      {
        try
        {
          string val = _userPropertyRepository.GetPrivateUserProperty(PropNameReminderLocation) as string;

          // Matching ignores case, e.g. "window" gives Window; null, empty or any other text falls
          // back to Embedded.
          if(!string.IsNullOrEmpty(val) && val.ToLower() == WindowLocationEnum.Embedded.ToString().ToLower())
            return WindowLocationEnum.Embedded;
          else
            if(!string.IsNullOrEmpty(val) && val.ToLower() == WindowLocationEnum.Window.ToString().ToLower())
            return WindowLocationEnum.Window;
          else
            return DefaultReminderLocation;
        }
        catch(Exception ex)
        {
          Logger.Error(string.Format("Exception at getting private user property {0}: {1}", PropNameReminderLocation, ex));
          ErrorWindow.ShowErrorWindow(ex);
          return DefaultReminderLocation;
        }
      }
      set
      {
        try
        {
          if(Logger.IsDebugEnabled)
            Logger.Debug("Setting private user property OSTM_ReminderLocation");  // do not localize

          // Stored as the enum's name, which is the text the getter compares against.
          _userPropertyRepository.SetPrivateUserProperty(PropNameReminderLocation, value.ToString());
        }
        catch(Exception ex)
        {
          Logger.Error(string.Format("Exception at setting private user property {0}: {1}", PropNameReminderLocation, ex));
          ErrorWindow.ShowErrorWindow(ex);
        }
      }
    } 

    #region Eventhandler

    private void btnOK_Click(object sender, RoutedEventArgs e)
    {
      SaveSettings();

      // Closes even if saving failed, since SaveSettings catches and reports its own errors.
      Close();
    }

    private void btnCancel_Click(object sender, RoutedEventArgs e)
    {
      Close();
    }

    private void btnApply_Click(object sender, RoutedEventArgs e)
    {
      SaveSettings();
    }

    /// <summary>
    /// Same digit-only filter as the duration box: current text plus typed text must be all digits
    /// or the input is dropped.
    /// </summary>
    private void txtTasksRefreshPeriod_PreviewTextInput(object sender, TextCompositionEventArgs e)
    {
      Regex regex = new Regex("^\\d*$");
      string txt = ((System.Windows.Controls.TextBox)sender).Text;
      txt = txt + e.Text;

      e.Handled = !regex.IsMatch(txt);
    }

    private void txtReminderCheckPeriod_PreviewTextInput(object sender, TextCompositionEventArgs e)
    {
      Regex regex = new Regex("^\\d*$");
      string txt = ((System.Windows.Controls.TextBox)sender).Text;
      txt = txt + e.Text;

      e.Handled = !regex.IsMatch(txt);
    }

    private void SaveSettings()
    {
      try
      {
        if(Logger.IsDebugEnabled)
          Logger.Debug("Saving private user properties.");

        // The PreviewTextInput eventhandler lets only digits in. An empty box, or digits too large
        // for an int, make TryParse fail and keep the stored value.
        int val;
        if(int.TryParse(txtTasksRefreshPeriod.Text, out val))
          TasksRefreshPeriod = val;

        if(int.TryParse(txtReminderCheckPeriod.Text, out val))
          ReminderCheckPeriod = val;

        // If neither radio button is checked, the stored location is left as it was.
        if(rbEmbedded.IsChecked == true)
          ReminderLocation = WindowLocationEnum.Embedded;
        else
          if(rbWindow.IsChecked == true)
          ReminderLocation = WindowLocationEnum.Window;
      }
      catch(Exception ex)
      {
        // One failure stops the remaining steps, but values already written are kept.
        Logger.Error(string.Format("Exception at saving private user properties: {0}", ex));
        ErrorWindow.ShowErrorWindow(ex);
      }
    }
    #endregion
  }
}
