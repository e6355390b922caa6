/*
 * Lets the user pick a task template from a grid and turns the selection into a new Task, which is
 * exposed through CurrentTask after the window closes. Initialize supplies the templates as the
 * DataContext, and the grid's Loaded event preselects the first row. The NewTask command, gated by
 * NewTask_CanExecute, and a double-click on the grid both run CreateNewTaskFromTemplate and then
 * close the window. The cancel button closes it without creating anything. Errors are logged and
 * shown in ErrorWindow, and the window stays open.
 */
using System;
using System.Collections.ObjectModel;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;
using log4net;
using braraVio.AddOns.TaskManager.Model;

namespace braraVio.AddOns.TaskManager.Gui.Library
{
    /// <summary>
    /// Interaction logic for NewTaskFromTemplate.xaml
    /// </summary>
    public partial class NewTaskFromTemplate
    {
        #region ---------------- private functions -------------

        #region ---------------- events -------------

        /// <summary>
        /// Copies the given list into a new ObservableCollection, so later changes to the caller's
        /// list do not reach the window; a null list throws from the collection constructor.
        /// </summary>
        public void Initialize(IList<TaskTemplate> taskTemplates)
        {
            DataContext = new ObservableCollection<TaskTemplate>(taskTemplates);
        }

        public NewTaskFromTemplate()
        {
            InitializeComponent();
            // Preselecting the first row on load makes HasCurrentTemplate true as soon as a
            // template is shown, so the NewTask command is enabled without a click.
            RadGridTemplateList.Loaded += (sender, e) => SelectFirstTemplate();    
        }

        /// <summary>
        /// Stays null unless CreateNewTaskFromTemplate succeeds, so after cancel the caller reads
        /// null.
        /// </summary>
        public Task CurrentTask { get; private set; }

         #endregion

        /// <summary>
        /// Yields null while the grid does not exist yet, when no row is selected, or when the
        /// selected item is not a TaskTemplate; HasCurrentTemplate and the create path both rely on
        /// this.
        /// </summary>
        private TaskTemplate CurrentTemplate
        {
            get
            {
                if (RadGridTemplateList == null)
                    return null;

                if ( RadGridTemplateList.SelectedItem == null)
                    return null;

                return RadGridTemplateList.SelectedItem as TaskTemplate;
            }
        } 

        private bool HasCurrentTemplate
        {
            get
            {
                return (CurrentTemplate != null);
            }
        }

        #region ---------------- functions -------------

        /// <summary>
        /// Selects the first tempalte in the grid list
        /// </summary>
        private void SelectFirstTemplate()
        {
            // With an empty grid nothing is selected, and the NewTask command stays disabled.
            if (RadGridTemplateList.Items.Count > 0)
                RadGridTemplateList.SelectedItem = RadGridTemplateList.Items[0];
        }

        /// <summary>
        /// Create a new task object, based on a Task template object.
        /// </summary>
        private void CreateNewTaskFromTemplate()
        {
            if (Logger.IsDebugEnabled)
                Logger.Debug("Called CreateNewTaskFromTemplate()");

            try
            {
                // The callers reach this only after HasCurrentTemplate or the command's CanExecute
                // has returned true, so a template is selected here.
                TaskTemplate ttTask = CurrentTemplate;

                //if task name is <new task>, set it to empty.
                if (!String.IsNullOrEmpty(ttTask.Name) &&
                    ttTask.Name.Substring(0, 1) == "<" &&
                    ttTask.Name.Substring(ttTask.Name.Length - 1) == ">")
                    ttTask.Name = null;

                // A placeholder name wrapped in angle brackets, such as "<new task>" (first
                // character '<', last '>'), was cleared to null above; ttTask is the selected
                // template object itself, so that clearing also changes the template held in the
                // grid's collection.
                this.CurrentTask = new Task(ttTask, null);
            }
            catch (Exception ex)
            {
                Logger.Error("Exception at CreateNewTask:", ex);
                // Rethrows after logging so the calling handler can keep the window open and show
                // the error; the exception is therefore logged twice.
                throw;
            }
        }

        #endregion

        #endregion

        #region ---------------- protected and public functions -------------
        private static readonly ILog Logger = LogManager.GetLogger(typeof(TaskDetails));
        #endregion

        #region ---------------- WPF- events -------------

        private void NewTask_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // WPF's command system re-queries this, so the NewTask command is enabled only while a
            // template row is selected.
            e.CanExecute = this.HasCurrentTemplate;                
        }

        #endregion

        private void NewTask_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            try
            {
                if (Logger.IsDebugEnabled)
                    Logger.Debug("Entry NewTask_Executed.");

                CreateNewTaskFromTemplate();

                // Reached only when creation did not throw, so a failure leaves the window open
                // with CurrentTask unchanged.
                Close();
            }
            catch (Exception ex)
            {
                Logger.Error("Exception at NewTask_Executed:", ex);

                ErrorWindow.ShowErrorWindow(ex);
            }
        }

        #region ---------------- WPF- control- events -------------

        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            if (Logger.IsDebugEnabled)
                Logger.Debug("Entry btnCancel_Click.");

            try
            {
                // Closing here leaves CurrentTask null.
                Close();
            }
            catch (Exception ex)
            {
                Logger.Error("btnCancel_Click: Exception at cloasing NewTaskFromTemplate window", ex);

                ErrorWindow.ShowErrorWindow(ex);
            }
        }

        private void RadGridTemplateList_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            try
            {
                if (Logger.IsDebugEnabled)
                    Logger.Debug("Entry RadGridTemplateList_MouseDoubleClick.");

                // A double-click does not pass through CanExecute, so the selection is checked
                // here; a double-click with nothing selected does nothing.
                if (HasCurrentTemplate)
                {
                    CreateNewTaskFromTemplate();

                    Close();
                }
            }
            catch (Exception ex)
            {
                Logger.Error("Exception at RadGridTemplateList_MouseDoubleClick:", ex);

                ErrorWindow.ShowErrorWindow(ex);
            }
        }

        #endregion
    }
}
