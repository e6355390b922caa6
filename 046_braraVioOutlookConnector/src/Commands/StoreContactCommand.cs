using System;
using System.ComponentModel.Composition;
using System.Linq;
using System.Reflection;
using System.Windows.Input;
using log4net;
using braraVio.ePost.Contracts;
using braraVio.ePost.Filing;

namespace braraVio.Outlook.Connector.Commands
{
    using braraVio.ePost.Filing.Contexts;

    /// <summary>
    /// Represents a command for storing a contact.
    /// </summary>
    [Export]
    public sealed class StoreContactCommand : ICommand, IPartImportsSatisfiedNotification
    {
        #region Constants

        /// <summary>
        /// The contact element
        /// </summary>
        private const string ContactElement = "braraVio.Contact";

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

        #endregion

        #region Event Handlers

        /// <summary>
        /// Called when the selection changed.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void OnSearchCategoryCollectionChanged(object sender, EventArgs e)
        {
            try
            {
                // Errors are caught so that a failing subscriber does not propagate into the
                // selection event.
                OnCanExecuteChanged(EventArgs.Empty);
            }
            catch (Exception ex)
            {
                Log.Error(ex.Message, ex);
            }
        }

        #endregion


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
                // check connection
                if (!this.FilingContext.Value.IsConnected)
                {
                    return false;
                }

                // no element selected or wasn't able to retrieve
                var element = this.SelectionSource.SelectedElements.OfType<IFileable>().FirstOrDefault();
                if (element == null)
                {
                    return false;
                }

                // check data type
                return string.Compare(element.DataType, ContactElement, StringComparison.OrdinalIgnoreCase) == 0;
            }
            catch (Exception ex)
            {
                // Any exception results in a disabled command instead of an error in the UI
                // binding.
                Log.Error(ex.Message, ex);
                return false;
            }
        }

        /// <summary>
        /// Executes the specified command.
        /// </summary>
        /// <param name="parameter">The command.</param>
        public void Execute(object parameter)
        {
        }

        /// <summary>
        /// Fires if the command changed.
        /// </summary>
        public event EventHandler CanExecuteChanged;

        /// <summary>
        /// Is called if all imports are satisfied.
        /// </summary>
        public void OnImportsSatisfied()
        {
            try
            {
                // register for changes
                this.FilingContext.Value.ConnectionStateChanged += (sender, e) => CanExecuteChanged?.Invoke(this, EventArgs.Empty);
                this.SelectionSource.SelectionChanged += this.OnSearchCategoryCollectionChanged;
            }
            catch (Exception ex)
            {
                Log.Error(ex.Message, ex);
            }
        }
    }
}
