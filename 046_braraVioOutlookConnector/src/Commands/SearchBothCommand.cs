using System;
using System.ComponentModel.Composition;
using System.Linq;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using log4net;
using log4net.Repository.Hierarchy;
using braraVio.ePost.Contracts;
using braraVio.ePost.Filing;
using braraVio.Outlook.Connector.Properties;
using braraVio.ePost.Filing.Contexts;


namespace braraVio.Outlook.Connector.Commands
{
    /// <summary>
    /// Represents a command for searching in central filing.
    /// </summary>
    [Export]
    public sealed class SearchBothCommand : ICommand, IPartImportsSatisfiedNotification
    {
        #region Constants

        /// <summary>
        /// The category name
        /// </summary>
        private const string CategoryName = "braravio.message.from-to";

        #endregion

        #region Fields

        /// <summary>
        /// The logger
        /// </summary>
        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        #endregion

        #region Properties

        /// <summary>
        /// Gets the filing context.
        /// </summary>
        /// <value>
        /// The filing context.
        /// </value>
        [Import]
        public Lazy<FilingContext> FilingContext { get; private set; }

        /// <summary>
        /// Gets or sets the session provider.
        /// </summary>
        /// <value>
        /// The session provider.
        /// </value>
        [Import]
        public SessionProvider SessionProvider { get; set; }

        /// <summary>
        /// Gets or sets the selection source.
        /// </summary>
        /// <value>
        /// The selection source.
        /// </value>
        [Import]
        public IElementSelectionSource SelectionSource { get; set; }

        /// <summary>
        /// Gets or sets the dispatcher service.
        /// </summary>
        /// <value>
        /// The dispatcher service.
        /// </value>
        [Import]
        public IDispatcherService DispatcherService { get; set; }

        #endregion

        #region Event Handlers

        /// <summary>
        /// Called when search category collection changed.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void OnSearchCategoryCollectionChanged(object sender, EventArgs e)
        {
            try
            {
                // Errors are caught because this handler serves both the category collection and
                // the selection events.
                OnCanExecuteChanged(EventArgs.Empty);
            }
            catch (Exception ex)
            {
                Log.Error(ex.Message, ex);
            }
        }

        #endregion

        #region ICommand Implementations

        /// <summary>
        /// Occurs when changes occur that affect whether or not the command should execute.
        /// </summary>
        public event EventHandler CanExecuteChanged;

        /// <summary>
        /// Called when [can execute changed].
        /// </summary>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void OnCanExecuteChanged(EventArgs e)
        {
            CanExecuteChanged?.Invoke(this, e);
        }

        /// <summary>
        /// Returns whether this command has execution rights.
        /// </summary>
        /// <param name="parameter">Parameter &lt;see cref="HostControl"/&gt; to search for.</param>
        /// <returns>Returns &lt;c&gt;true&lt;/c&gt; if search is possible, otherwise &lt;c&gt;false&lt;/c&gt;.</returns>
        public bool CanExecute(object parameter)
        {
            try
            {
                var context = this.FilingContext.Value;

                // check connection
                if (!context.IsConnected)
                {
                    return false;
                }

                // no element selected or wasn't able to retrieve
                var element = this.SelectionSource.SelectedElements.OfType<IFileable>().FirstOrDefault();
                if (element == null)
                {
                    return false;
                }

                // are there any sub queries
                return context.SearchCategories.Any(x => string.Compare(x.Category.Name, CategoryName, StringComparison.OrdinalIgnoreCase) == 0 && string.Compare(x.Category.TypeName, element.DataType, StringComparison.OrdinalIgnoreCase) == 0);
            }
            catch (Exception ex)
            {
                Log.Error(ex.Message, ex);
                return false;
            }
        }

        /// <summary>
        /// Executes the underlying command.
        /// </summary>
        /// <param name="parameter">Parameter &lt;see cref="HostControl"/&gt; to search for.</param>
        public void Execute(object parameter)
        {
            try
            {
                // check connection
                if (!this.SessionProvider.CheckConnection())
                {
                    Log.Info("not connected");
                    MessageBox.Show(Resources.NoConnection, Resources.ApplicationName, MessageBoxButton.OK, MessageBoxImage.Hand);
                    return;
                }

                // no element selected
                var element = this.SelectionSource.SelectedElements.OfType<IFileable>().First();
                // This match is case-sensitive on the type and lower-cases the outer Name rather
                // than Category.Name, so a category accepted by CanExecute can still miss here and
                // throw.
                var questionaire = this.FilingContext.Value.SearchCategories.First(x => x.Name.ToLower() == CategoryName && x.Category.TypeName == element.DataType);
                // The host control parameter is passed through unchanged to the category's own
                // search command.
                questionaire.SearchCommand.Execute(parameter);
            }
            catch (Exception ex)
            {
                Log.Error(ex.Message, ex);
            }
        }

        #endregion

        #region IPartImportsSatisfiedNotification

        /// <summary>
        /// Is called if all imports are satisfied.
        /// </summary>
        public void OnImportsSatisfied()
        {
            try
            {
                // register for container changes
                this.FilingContext.Value.SearchCategories.CollectionChanged += this.OnSearchCategoryCollectionChanged;
                this.SelectionSource.SelectionChanged += this.OnSearchCategoryCollectionChanged;
            }
            catch (Exception ex)
            {
                Log.Error(ex.Message, ex);
            }
        }

        #endregion
    }
}
