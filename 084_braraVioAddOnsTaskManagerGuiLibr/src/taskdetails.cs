/*
 * Code-behind for a task detail editor whose bound task is whatever IAbstractTask sits in
 * DataContext. Initialize must be called with the repositories before the commands are useful: it
 * stores them and points the XAML TaskTypeProvider at the template repository so the task type
 * combobox gets its list. Each command handler first checks the current task and its CanUser
 * flags, then works on CurrentTask through the record link service or a DelegateTaskWindow dialog,
 * logging failures and showing them in ErrorWindow. Picking a template for a new task fills the
 * task's fields, and a successful delegation raises RefreshTasksRequested.
 */
namespace braraVio.AddOns.TaskManager.Gui.Library
{
  using System;
  using System.Windows;
  using System.Windows.Controls;
  using System.Windows.Input;
  using braraVio.AddOns.TaskManager.Model;
  using Telerik.Windows.Controls;

  /// <summary>
  /// Interaction logic for TaskDetails.xaml
  /// </summary>
  public partial class TaskDetails : UserControl
  {
    /// <summary>
    /// One logger is shared by all instances of the control.
    /// </summary>
    private static readonly log4net.ILog Logger = log4net.LogManager.GetLogger(typeof(TaskDetails));
    /// <summary>
    /// Stays null if Initialize is given no record link service; the link and show commands test
    /// for null in their CanExecute handlers.
    /// </summary>
    private IRecordLinkService _recordLinkService = null;
    /// <summary>
    /// These three repositories are set only by Initialize and are passed on to DelegateTaskWindow,
    /// so they are null until Initialize has run.
    /// </summary>
    private ITaskRepository _taskRepository;
    private IAlarmRepository _alarmRepository;
    private IUserRepository _userRepository;

    #region Events

    /// <summary>
    /// Event which is fired if tasks should be refreshed.
    /// </summary>
    public event EventHandler<EventArgs> RefreshTasksRequested;

    #endregion Events

    #region ctors and methods

    /// <summary>
    /// Initializes a new instance of the <see cref="TaskDetails"/> class.
    /// </summary>
    public TaskDetails()
    {
      if (Logger.IsDebugEnabled)
      {
        Logger.Debug("Create TaskDetails instance");
      }

      // Loads the XAML, including the TaskTypeProvider resource that Initialize reads, so
      // Initialize must come after construction.
      this.InitializeComponent();
    }

    /// <summary>
    /// Initializes the specified record link service.
    /// </summary>
    /// <param name="taskRepository">The task repository.</param>
    /// <param name="alarmRepository">The alarm repository.</param>
    /// <param name="userRepository">The user repository.</param>
    /// <param name="recordLinkService">The record link service.</param>
    /// <param name="taskTemplateRepository">The task template repository.</param>
    public void Initialize(ITaskRepository taskRepository, IAlarmRepository alarmRepository, IUserRepository userRepository, IRecordLinkService recordLinkService, ITaskTemplateRepository taskTemplateRepository)
    {
      if (Logger.IsDebugEnabled)
      {
        Logger.Debug("Entry TaskDetails.Initialize");
      }

      // Every exception here, including the argument checks, is logged and then rethrown to the
      // caller.
      try
      {
        // recordLinkService is deliberately not among the checked arguments; a null service only
        // disables the commands that need it.
        if (taskRepository == null)
        {
          throw new ArgumentNullException("taskRepository", "taskRepository is null.");
        }

        if (alarmRepository == null)
        {
          throw new ArgumentNullException("alarmRepository", "alarmRepository is null.");
        }

        if (userRepository == null)
        {
          throw new ArgumentNullException("userRepository", "userRepository is null.");
        }

        if (taskTemplateRepository == null)
        {
          throw new ArgumentNullException("taskTemplateRepository", "taskTemplateRepository is null.");
        }

        this._recordLinkService = recordLinkService;
        this._taskRepository = taskRepository;
        this._alarmRepository = alarmRepository;
        this._userRepository = userRepository;

        // init the task type combobox
        System.Windows.Data.ObjectDataProvider providerArtikelListe = this.Resources["TaskTypeProvider"] as System.Windows.Data.ObjectDataProvider;
        // The provider calls GetTaskTemplates on the template repository, and InitialLoad runs
        // that query now so the combobox is filled right away.
        providerArtikelListe.ObjectInstance = taskTemplateRepository;
        providerArtikelListe.MethodName = "GetTaskTemplates";
        providerArtikelListe.InitialLoad();
      }
      catch (Exception ex)
      {
        Logger.Error("Exception occured in Initialize", ex);
        throw;
      }
    }

    /// <summary>
    /// Fires the event if tasks should be refreshed.
    /// </summary>
    private void RefreshTasks()
    {
      // Nothing is raised when no handler is subscribed.
      if (this.RefreshTasksRequested != null)
      {
        this.RefreshTasksRequested(this, EventArgs.Empty);
      }
    }

    /// <summary>
    /// Fills the task with template.
    /// </summary>
    /// <param name="template">The template.</param>
    private void FillTaskWithTemplate(TaskTemplate template)
    {
      if (Logger.IsDebugEnabled)
      {
        Logger.Debug("Entry FillTaskWithTemplate");
      }

      // Applying a template is a no-op without a template or when the DataContext is not the
      // concrete Task type.
      if (template == null)
      {
        return;
      }

      if (!(this.CurrentTask is Task))
      {
        return;
      }

      // A name wrapped in angle brackets, such as "<Select>", counts as no real type: the first
      // and last characters are "<" and ">", so TaskType is cleared. A one-character name "<" does
      // not match, because its last character is not ">".
      if (string.IsNullOrEmpty(template.Name) || ((template.Name.Substring(0, 1) == "<") && (template.Name.Substring(template.Name.Length - 1) == ">")))
      {
        this.CurrentTask.TaskType = null;
      }

      // Subject, category and description are only filled when still empty; the inequality check
      // skips the write when the template holds the same value.
      if (string.IsNullOrEmpty(this.CurrentTask.Subject) && (this.CurrentTask.Subject != template.Subject))
      {
        this.CurrentTask.Subject = template.Subject;
      }

      // The start date moves only while it is still today. With StartFromToday 3 it becomes now
      // plus three days, including the current time of day.
      if ((((ITask)this.CurrentTask).StartDate.Equals(DateTime.Today)) && (template.StartFromToday != 0))
      {
        ((ITask)this.CurrentTask).StartDate = DateTime.Now.AddDays(template.StartFromToday);
      }

      // Runs after the start date step, so the end date builds on the possibly moved start. For
      // example, a start of today plus 3 and a Duration of 2 give an end of today plus 5.
      if ((this.CurrentTask.EndDate.Equals(DateTime.Today)) && (template.Duration != 0))
      {
        this.CurrentTask.EndDate = ((ITask)this.CurrentTask).StartDate.Value.AddDays(template.Duration);
      }

      // Importance is replaced only while it still holds the default Normal, so a value the user
      // already changed is kept.
      if (this.CurrentTask.Importance == Importance.Normal.ToString())
      {
        if (this.CurrentTask.Importance != template.Importance.ToString())
        {
          this.CurrentTask.Importance = template.Importance.ToString();
        }
      }

      if (string.IsNullOrEmpty(this.CurrentTask.Category) && (this.CurrentTask.Category != template.Category))
      {
        this.CurrentTask.Category = template.Category;
      }

      if (string.IsNullOrEmpty(this.CurrentTask.Description) && (this.CurrentTask.Description != template.Description))
      {
        this.CurrentTask.Description = template.Description;
      }

      // Unlike the text fields, Responsible and ResponsibleGroup are overwritten whenever they
      // differ from the template, even if already set.
      if (!this.CurrentTask.Responsible.Equals(template.Responsible))
      {
        this.CurrentTask.Responsible = template.Responsible;
      }

      if (!((ITask)this.CurrentTask).ResponsibleGroup.Equals(template.ResponsibleGroup))
      {
        ((ITask)this.CurrentTask).ResponsibleGroup = template.ResponsibleGroup;
      }
    }
   #endregion ctors and methods

    #region properties
    /// <summary>
    /// Returns null without a DataContext and throws ApplicationException when the DataContext is
    /// not an IAbstractTask, so every handler that reads it can throw on a wrong binding.
    /// </summary>
    private IAbstractTask CurrentTask
    {
      get
      {
        if (this.DataContext == null)
        {
          return null;
        }

        IAbstractTask task = this.DataContext as IAbstractTask;

        if (task == null)
        {
          throw new System.ApplicationException(string.Format("Datacontext of TastDetails is of invalid type {0}.", this.DataContext.GetType()));
        }

        return task;
      }
    }

    private bool HasCurrentTask
    {
      get
      {
        // Checks only for presence, not type; the type is checked when CurrentTask is read.
        return this.DataContext != null;
      }
    }

    private bool HasCurrentTaskWithLinkedRecord
    {
      get
      {
        // The && ensures CurrentTask and LinkedRecord are only read when a DataContext exists.
        return this.HasCurrentTask && (!this.CurrentTask.LinkedRecord.IsEmpty);
      }
    }
    #endregion properties

    #region command evaluations
    /// <summary>
    /// Evaluates if the linkTaskToRecord command can be executed.
    /// </summary>
    /// <param name="sender">Command sender.</param>
    /// <param name="e">Additional event arguments.</param>
    private void LinkTaskToRecord_CanExecute(object sender, CanExecuteRoutedEventArgs e)
    {
      // Linking needs a task that allows it and a record link service from Initialize.
      e.CanExecute = this.HasCurrentTask && this.CurrentTask.CanUserLinkToRecord && (this._recordLinkService != null);
    }

    /// <summary>
    /// Executes the linkTaskToRecord command.
    /// </summary>
    /// <param name="sender">Command sender.</param>
    /// <param name="e">Additional event arguments.</param>
    private void LinkTaskToRecord_Executed(object sender, ExecutedRoutedEventArgs e)
    {
      if (!this.HasCurrentTask)
      {
        if (Logger.IsDebugEnabled)
        {
          Logger.Debug("Called LinkTaskToRecord_Executed but has no current task");
        }

        return;
      }

      try
      {
        if (Logger.IsInfoEnabled)
        {
          Logger.InfoFormat("LinkTaskToRecord_Executed: current task {0}", this.CurrentTask);
        }

        // The task's link is replaced by whatever the service creates; the service is used without
        // a null check, relying on CanExecute.
        this.CurrentTask.LinkedRecord = this._recordLinkService.Create();

        if (Logger.IsDebugEnabled)
        {
          Logger.DebugFormat("Linked Record {0} to task {1}", this.CurrentTask.LinkedRecord, this.CurrentTask);
        }
      }
      catch (Exception ex)
      {
        Logger.Error(string.Format("LinkTaskToRecord_Executed: Exception at task {0}", this.CurrentTask), ex);
        ErrorWindow.ShowErrorWindow(ex);
      }
    }

    /// <summary>
    /// Evaluates if the DeleteLinkToRecord command can be executed.
    /// </summary>
    /// <param name="sender">Command sender.</param>
    /// <param name="e">Additional event arguments.</param>
    private void DeleteLinkToRecord_CanExecute(object sender, CanExecuteRoutedEventArgs e)
    {
      // Removing a link needs no service, only an existing link and the right to change it.
      e.CanExecute = this.HasCurrentTaskWithLinkedRecord && this.CurrentTask.CanUserLinkToRecord;
    }

    /// <summary>
    /// Executes the DeleteLinkToRecord command.
    /// </summary>
    /// <param name="sender">Command sender.</param>
    /// <param name="e">Additional event arguments.</param>
    private void DeleteLinkToRecord_Executed(object sender, ExecutedRoutedEventArgs e)
    {
      if (!this.HasCurrentTaskWithLinkedRecord)
      {
        if (Logger.IsDebugEnabled)
        {
          Logger.Debug("Called DeleteLinkToRecord_Executed but has no current task or task has no valid RecordLink.");
        }

        return;
      }

      try
      {
        if (Logger.IsInfoEnabled)
        {
          Logger.InfoFormat("DeleteLinkToRecord_Executed: current task {0}", this.CurrentTask);
        }

        // Clearing assigns the shared EmptyRecordLink rather than null, because
        // HasCurrentTaskWithLinkedRecord reads LinkedRecord.IsEmpty and a null link would throw
        // there.
        this.CurrentTask.LinkedRecord = RecordLink.EmptyRecordLink;
      }
      catch (Exception ex)
      {
        Logger.Error(string.Format("DeleteLinkToRecord_Executed: Exception at task {0}", this.CurrentTask), ex);
        ErrorWindow.ShowErrorWindow(ex);
      }
    }

    /// <summary>
    /// Evaluates if the ShowTaskInApplication command can be executed.
    /// </summary>
    /// <param name="sender">Command sender.</param>
    /// <param name="e">Additional event arguments.</param>
    private void ShowTaskInApplication_CanExecute(object sender, CanExecuteRoutedEventArgs e)
    {
      // Showing needs a linked record and the service that can open it.
      e.CanExecute = this.HasCurrentTaskWithLinkedRecord && (this._recordLinkService != null);
    }

    /// <summary>
    /// Executes the ShowTaskInApplication command.
    /// </summary>
    /// <param name="sender">Command sender.</param>
    /// <param name="e">Additional event arguments.</param>
    private void ShowTaskInApplication_Executed(object sender, ExecutedRoutedEventArgs e)
    {
      if (!this.HasCurrentTaskWithLinkedRecord)
      {
        if (Logger.IsDebugEnabled)
        {
          Logger.Debug("Called ShowTaskInApplication_Executed but has no current task or task has no valid RecordLink.");
        }

        return;
      }

      try
      {
        if (Logger.IsInfoEnabled)
        {
          Logger.InfoFormat("ShowTaskInApplication_Executed: current task {0}", this.CurrentTask);
        }

        this._recordLinkService.ShowInApplication(this.CurrentTask.LinkedRecord);
      }
      catch (Exception ex)
      {
        Logger.Error(string.Format("ShowTaskInApplication_Executed: Exception at task {0}", this.CurrentTask), ex);
        ErrorWindow.ShowErrorWindow(ex);
      }
    }

    /// <summary>
    /// Evaluates if the DelegateTask command can be executed.
    /// </summary>
    /// <param name="sender">Command sender.</param>
    /// <param name="e">Additional event arguments.</param>
    private void DelegateTask_CanExecute(object sender, CanExecuteRoutedEventArgs e)
    {
      e.CanExecute = this.HasCurrentTask && this.CurrentTask.CanUserDelegate;
    }

    /// <summary>
    /// Executes the DelegateTask command.
    /// </summary>
    /// <param name="sender">Command sender.</param>
    /// <param name="e">Additional event arguments.</param>
    private void DelegateTask_Executed(object sender, ExecutedRoutedEventArgs e)
    {
      // There is no task guard here; the handler relies on DelegateTask_CanExecute having required
      // a task that allows delegation.
      try
      {
        if (Logger.IsInfoEnabled)
        {
          Logger.InfoFormat("DelegateTask_Executed: current task {0}", this.CurrentTask);
        }

        // With a parent window the dialog is owned by it; without one it is centred on the screen.
        var mainWindow = Window.GetWindow(this);

        var dlg = new DelegateTaskWindow();
        if (mainWindow != null)
        {
          dlg.Owner = mainWindow;
        }
        else
        {
          dlg.WindowStartupLocation = WindowStartupLocation.CenterScreen;
        }

        dlg.Initialize(this.CurrentTask, this._userRepository, this._taskRepository, this._alarmRepository);

        // ShowDialog blocks until the dialog closes, so Delegated is read only after the user has
        // finished.
        dlg.ShowDialog();

        if (dlg.Delegated)
        {
          this.RefreshTasks();
        }
      }
      catch (Exception ex)
      {
        Logger.Error(string.Format("DelegateTask_Executed: Exception at task {0}", this.CurrentTask), ex);
        ErrorWindow.ShowErrorWindow(ex);
      }
    }
    #endregion command evaluations

    #region Event Handler
    private void cmbTaskType_SelectionChanged(object sender, SelectionChangedEventArgs e)
    {
      // Templates apply only to new tasks; for existing tasks a selection changes nothing.
      if (this.CurrentTask != null && this.CurrentTask.IsNew)
      {
        ComboBox cb = (ComboBox)e.OriginalSource;
        var template = (TaskTemplate)cb.SelectedItem;
        if (template != null)
        {
          this.FillTaskWithTemplate(template);
          // The combobox is disabled after a template is applied, so the user cannot pick another
          // template for this task.
          this.cmbTaskType.IsEnabled = false;
        }
      }
    }

    private void txtDuration_PreviewTextInput(object sender, TextCompositionEventArgs e)
    {
      // Matches digits only, and also the empty string, so clearing the field is allowed.
      System.Text.RegularExpressions.Regex intTest = new System.Text.RegularExpressions.Regex(@"^[\d]{0,}$");

      object value = (sender as RadMaskedTextBox).Value;
      // The candidate text is the current value with the typed text appended. For example, value
      // 12 plus typed "a" gives "12a", which fails the test, so setting Handled blocks the
      // keystroke.
      string test = (value == null ? "" : value.ToString()) + e.Text;

      e.Handled = !intTest.IsMatch(test);
    }

    /// <summary>
    /// Closes the picker's drop-down as soon as a date is selected.
    /// </summary>
    private void RadDateTimePicker_SelectionChanged(object sender, SelectionChangedEventArgs e)
    {
      (sender as RadDateTimePicker).IsDropDownOpen = false;
    }
    #endregion
  }
}
