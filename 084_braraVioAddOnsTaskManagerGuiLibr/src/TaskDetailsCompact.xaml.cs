/*
 * A WPF user control that edits the task held in its DataContext, which must be an IAbstractTask.
 * Initialize must run first: it stores the repositories and loads task templates into the
 * "TaskTypeProvider" resource. For a new task, picking a template in cmbTaskType copies template
 * values into fields still at their defaults, then locks the combo. The CanExecute/Executed pairs
 * link, unlink or show a record and open a modal delegation dialog, logging failures and showing
 * them in ErrorWindow. Input handlers keep the duration box to digits and close date picker
 * drop-downs after a pick.
 */
using System;
using System.ComponentModel;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;

using log4net;

using braraVio.AddOns.TaskManager.Model;

using Telerik.Windows.Controls;

namespace braraVio.AddOns.TaskManager.Gui.Library
{
  /// <summary>
  /// Interaction logic for TaskDetailsCompact.xaml
  /// Code behind for compact mask, that usually should be displayed within TaskManagerGui
  /// </summary>
  public partial class TaskDetailsCompact : UserControl
  {
    #region Fields

    /// <summary>
    /// Static, so one logger is shared by all instances of the control.
    /// </summary>
    private static readonly ILog Logger = LogManager.GetLogger(typeof(TaskDetailsCompact));
    /// <summary>
    /// Initialize does not check this for null, so it may stay null; the link and show commands
    /// stay disabled while it is.
    /// </summary>
    private IRecordLinkService _recordLinkService;
    private ITaskRepository _taskRepository;
    private IAlarmRepository _alarmRepository;
    private IUserRepository _userRepository;
    #endregion

    public TaskDetailsCompact()
    {
      if(Logger.IsDebugEnabled)
        Logger.Debug("Create TaskDetailsCompact instance");

      InitializeComponent();
    }

    /// <summary>
    /// Fields are assigned only after the four null checks pass, so a failed call leaves the
    /// earlier references in place. Any exception is logged and rethrown to the caller.
    /// </summary>
    public void Initialize(ITaskRepository taskRepository, IAlarmRepository alarmRepository, 
      IUserRepository userRepository, IRecordLinkService recordLinkService,
      ITaskTemplateRepository taskTemplateRepository)
    {
      if(Logger.IsDebugEnabled)
        Logger.Debug("Entry TaskDetailsCompact.Initialize");

      try
      {
        if(taskRepository == null)
          throw new ArgumentNullException("taskRepository", "taskRepository is null.");
        if(alarmRepository == null)
          throw new ArgumentNullException("alarmRepository", "alarmRepository is null.");
        if(userRepository == null)
          throw new ArgumentNullException("userRepository", "userRepository is null.");
        if(taskTemplateRepository == null)
          throw new ArgumentNullException("taskTemplateRepository", "taskTemplateRepository is null.");

        _recordLinkService = recordLinkService;
        _taskRepository = taskRepository;
        _alarmRepository = alarmRepository;
        _userRepository = userRepository;
        
        // retrieve the list of task types
        var od = Resources["TaskTypeProvider"] as ObjectDataProvider;
        // The provider calls GetTaskTemplates on this repository instance, so the combo's items
        // come from the template repository passed in here.
        od.ObjectInstance = taskTemplateRepository;
        od.MethodName = "GetTaskTemplates";
        // InitialLoad runs the query now that both the instance and the method name are set.
        od.InitialLoad();
      }
      catch( Exception ex )
      {
        Logger.Error("Exception occured in Initialize", ex);
        throw;
      }
    }

    /// <summary>
    /// fills the relevant fields with content of the template
    /// </summary>
    /// <param name="template"></param>
    private void FillTaskWithTemplate( TaskTemplate template )
    {
      if(Logger.IsDebugEnabled)
        Logger.Debug("Entry FillTaskWithTemplate");

      // Most fields take the template value only while still empty or default. A name that is
      // empty or starts with "<" and ends with ">" clears TaskType. If StartDate is still today
      // and StartFromToday is 3, StartDate becomes the current time plus 3 days. EndDate is set
      // after StartDate, so with Duration 5 it becomes that new start plus 5 days.
      if(template == null) return;

      // clear tasktype, if template is not a real one
      if(String.IsNullOrEmpty(template.Name) || template.Name.Substring(0, 1) == "<" && template.Name.Substring(template.Name.Length - 1) == ">")
        CurrentTask.TaskType = null;

      // subject
      if(String.IsNullOrEmpty(CurrentTask.Subject) && CurrentTask.Subject != template.Subject) CurrentTask.Subject = template.Subject;
      
      // start date - only modify auto populated start date
      if(CurrentTask.StartDate.Equals( DateTime.Today) && template.StartFromToday != 0)
        CurrentTask.StartDate = DateTime.Now.AddDays( template.StartFromToday );
      // end date - end date is in task derived from AbstractTask only
      if(CurrentTask.EndDate.Equals(DateTime.Today) && template.Duration != 0 )
        CurrentTask.EndDate = CurrentTask.StartDate.Value.AddDays( template.Duration );

      // priority
      if(CurrentTask.Importance == Importance.Normal.ToString())
      {
        // Only a task still at Normal importance takes the template's importance; any other value
        // the user chose is kept.
        if(CurrentTask.Importance != template.Importance.ToString())
          CurrentTask.Importance = template.Importance.ToString();
      }

      // category
      if(String.IsNullOrEmpty(CurrentTask.Category) && CurrentTask.Category != template.Category) CurrentTask.Category = template.Category;
      // description
      if(String.IsNullOrEmpty(CurrentTask.Description) && CurrentTask.Description != template.Description) CurrentTask.Description = template.Description;
      // responsible
      if(!CurrentTask.Responsible.Equals(template.Responsible)) CurrentTask.Responsible = template.Responsible;
      // responsible group
      ITask currentTask = (ITask)CurrentTask;
      // Responsible and ResponsibleGroup are overwritten whenever they differ, even if already
      // filled. The cast needs the DataContext to also implement ITask, or it throws
      // InvalidCastException.
      if(!currentTask.ResponsibleGroup.Equals(template.ResponsibleGroup)) currentTask.ResponsibleGroup = template.ResponsibleGroup;
    }

    #region Parameters

    /// <summary>
    /// Returns null when there is no DataContext and throws ApplicationException when the
    /// DataContext is not an IAbstractTask.
    /// </summary>
    private IAbstractTask CurrentTask
    {
      get
      {
        if(DataContext == null)
          return null;

        IAbstractTask currentTask = DataContext as IAbstractTask;
        if(currentTask == null)
          throw new ApplicationException(string.Format("Datacontext of TaskDetailsCompact is of invalid type {0}.",
            DataContext.GetType()));

        return currentTask;
      }
    }

    /// <summary>
    /// Tests only for a non-null DataContext, so a later CurrentTask read can still throw on a
    /// wrong type.
    /// </summary>
    private bool HasCurrentTask
    {
      get { return DataContext != null; }
    }

    private bool HasCurrentTaskWithLinkedRecord
    {
      // Short-circuits, so LinkedRecord is read only when a DataContext exists.
      get { return HasCurrentTask && !CurrentTask.LinkedRecord.IsEmpty; }
    }

    #endregion

    #region Eventhandler

    private void LinkTaskToRecord_CanExecute( object sender, CanExecuteRoutedEventArgs e )
    {
      // Linking needs both a task and a record link service.
      e.CanExecute = HasCurrentTask && _recordLinkService != null;
    }

    private void LinkTaskToRecord_Executed( object sender, ExecutedRoutedEventArgs e )
    {
      if(!HasCurrentTask)
      {
        if(Logger.IsDebugEnabled)
          Logger.Debug("Called LinkTaskToRecord_Executed but has no current task");
        return;
      }

      try
      {
        if( Logger.IsInfoEnabled)
          Logger.InfoFormat("LinkTaskToRecord_Executed: current task {0}", CurrentTask);

        // The newly created link replaces any link the task already had.
        CurrentTask.LinkedRecord = _recordLinkService.Create();

        if( Logger.IsDebugEnabled)
          Logger.DebugFormat("Linked Record {0} to task {1}", CurrentTask.LinkedRecord, CurrentTask);
      }
      catch( Exception ex )
      {
        // CurrentTask is read again here so the failing task appears in the log.
        Logger.Error(string.Format("LinkTaskToRecord_Executed: Exception at task {0}", CurrentTask), ex);
        ErrorWindow.ShowErrorWindow(ex);
      }
    }

    private void DeleteLinkToRecord_CanExecute( object sender, CanExecuteRoutedEventArgs e )
    {
      e.CanExecute = HasCurrentTaskWithLinkedRecord;
    }

    private void DeleteLinkToRecord_Executed( object sender, ExecutedRoutedEventArgs e )
    {
      if(!HasCurrentTaskWithLinkedRecord)
      {
        if(Logger.IsDebugEnabled)
          Logger.Debug("Called DeleteLinkToRecord_Executed but has no current task or task has no valid RecordLink.");
        return;
      }

      try
      {
        if(Logger.IsInfoEnabled)
          Logger.InfoFormat("DeleteLinkToRecord_Executed: current task {0}",CurrentTask);

        // Unlinking assigns the shared empty link value instead of null.
        CurrentTask.LinkedRecord = RecordLink.EmptyRecordLink;
      }
      catch(Exception ex)
      {
        Logger.Error(string.Format("DeleteLinkToRecord_Executed: Exception at task {0}", CurrentTask), ex);
        ErrorWindow.ShowErrorWindow(ex);
      }
    }

    private void ShowTaskInApplication_CanExecute(object sender, CanExecuteRoutedEventArgs e)
    {
      e.CanExecute = HasCurrentTaskWithLinkedRecord && _recordLinkService != null;
    }

    private void ShowTaskInApplication_Executed(object sender, ExecutedRoutedEventArgs e)
    {
      if(!HasCurrentTaskWithLinkedRecord)
      {
        if(Logger.IsDebugEnabled)
          Logger.Debug("Called ShowTaskInApplication_Executed but has no current task or task has no valid RecordLink.");
        return;
      }

      try
      {
        if( Logger.IsInfoEnabled)
          Logger.InfoFormat("ShowTaskInApplication_Executed: current task {0}", CurrentTask);

        _recordLinkService.ShowInApplication(CurrentTask.LinkedRecord);
      }
      catch(Exception ex)
      {
        Logger.Error(string.Format("ShowTaskInApplication_Executed: Exception at task {0}", CurrentTask), ex);
        ErrorWindow.ShowErrorWindow(ex);
      }
    }

    private void DelegateTask_CanExecute(object sender, CanExecuteRoutedEventArgs e)
    {
      e.CanExecute = HasCurrentTask
                        && CurrentTask.CanUserDelegate;
    }

    /// <summary>
    /// The current task is not checked again here; DelegateTask_CanExecute gates the command on
    /// HasCurrentTask and CanUserDelegate.
    /// </summary>
    private void DelegateTask_Executed(object sender, ExecutedRoutedEventArgs e)
    {
      try
      {
        if( Logger.IsInfoEnabled)
          Logger.InfoFormat("DelegateTask_Executed: current task {0}", CurrentTask);

        Window owningWindow = Window.GetWindow(this);

        DelegateTaskWindow delegationWindow = new DelegateTaskWindow();
        // GetWindow returns null when the control is not hosted in a Window; the dialog is then
        // centred on screen instead of owned.
        if(owningWindow != null)
        {
          delegationWindow.Owner = owningWindow;
        }
        else
        {
          delegationWindow.WindowStartupLocation = WindowStartupLocation.CenterScreen;
        }

        delegationWindow.Initialize(CurrentTask, _userRepository, _taskRepository, _alarmRepository);
        // ShowDialog blocks until the delegation window closes.
        delegationWindow.ShowDialog();
      }
      catch(Exception ex)
      {
        Logger.Error(string.Format("DelegateTask_Executed: Exception at task {0}", CurrentTask), ex);
        ErrorWindow.ShowErrorWindow(ex);
      }
    }
    #endregion

    private void cmbTaskType_SelectionChanged(object sender, SelectionChangedEventArgs e)
    {
      // Templates apply only to new tasks; selections on existing tasks leave the task unchanged.
      if(CurrentTask != null && CurrentTask.IsNew)
      {
        var changedTemplate = (TaskTemplate)((ComboBox)e.OriginalSource).SelectedItem;

        if(changedTemplate != null)
        {
          FillTaskWithTemplate(changedTemplate);
          // After one template has been applied the combo is disabled, so a second template cannot
          // be applied; this handler never re-enables it.
          cmbTaskType.IsEnabled = false;
        }
      }
    }

    private void txtDuration_PreviewTextInput(object sender, TextCompositionEventArgs e)
    {
      // The pattern accepts only strings made entirely of digits, including the empty string.
      Regex regex = new Regex("^[\\d]{0,}$");
      // A null Value counts as empty. The typed text is appended at the end whatever the caret
      // position, e.g. Value 12 plus "a" gives "12a", which fails the pattern, so Handled becomes
      // true and the key is dropped.
      string txt = ((sender as RadMaskedTextBox).Value ?? string.Empty).ToString();
      txt = txt + e.Text;

      e.Handled = !regex.IsMatch(txt);
    }
    
    private void RadDateTimePicker_SelectionChanged(object sender, SelectionChangedEventArgs e)
    {
      // ensure save of manually entered date - WPF coding style
      (sender as RadDateTimePicker).IsDropDownOpen = false;
    }
  }
}
