using System;

namespace braraVio.AddOns.TaskManager.Model
{
    /// <summary>
    /// Provides an extended ErrorMsg-Object for the ErrorBar displayed in the view.
    /// </summary>
    /// <remarks>Use this class as a base class for your own ErrorBar!</remarks>
    public class ErrorBar
    {
        #region Constructors

        /// <summary>
        /// Provides a red error bar with error description, time and of course a detailed exception description.
        /// </summary>
        /// <param name="ex">The pefromed exception.</param>
        /// <param name="actionDescription">The description of the action that failed by the user (can be null).</param>
        public ErrorBar(Exception ex, string actionDescription)
        {
            // ex must not be null, because its Message is read when building the description.
            Exception = ex;
            ActionDescription = actionDescription;
            // With a null action description the text starts with " - ", since null concatenates
            // as an empty string. The time shown is when the bar was created, in long time format
            // of the current culture.
            ErrorDescription = ActionDescription + " - " + ex.Message + " [" + DateTime.Now.ToLongTimeString() + "]";
        }

        /// <summary>
        /// Provides a filled error bar.
        /// </summary>
        /// <param name="ex">The pefromed exception.</param>
        /// <param name="actionDescription">The description of the action that failed by the user (can be null).</param>
        /// <param name="retryCommand">A command called when the user clicks on the retry button.</param>
        public ErrorBar(Exception ex, string actionDescription, string retryCommand) : this(ex, actionDescription)
        {
            // Stored as a string; this class does not execute it.
            RetryCommand = retryCommand;
        }

        /// <summary>
        /// Provides a filled error bar.
        /// </summary>
        /// <param name="ex">The pefromed exception.</param>
        /// <param name="actionDescription">The description of the action that failed by the user (can be null).</param>
        /// <param name="retryCommand">A command called when the user clicks on the retry button.</param>
        /// <param name="parameter">The parameter to hand over to the retry command (can be null).</param>
        public ErrorBar(Exception ex, string actionDescription, string retryCommand, object parameter) : this(ex, actionDescription, retryCommand)
        {
            // Parameter is kept only for the retry command to pick up.
            Parameter = parameter;
        }

        /// <summary>
        /// Provides a filled error bar.
        /// </summary>
        /// <param name="ex">The pefromed exception.</param>
        /// <param name="actionDescription">The description of the action that failed by the user (can be null).</param>
        /// <param name="retryCommand">A command called when the user clicks on the retry button.</param>
        /// <param name="detailsCommand">A command called when the user clicks on the details button.</param>
        /// <param name="parameter">The parameter to hand over to the retry command (can be null).</param>
        public ErrorBar(Exception ex, string actionDescription, string retryCommand, string detailsCommand, object parameter) : this(ex, actionDescription, retryCommand, parameter)
        {
            // Chained through every shorter constructor, so all earlier fields are set before
            // DetailsCommand.
            DetailsCommand = detailsCommand;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the pefromed exception.
        /// </summary>
        public Exception Exception { get; private set; }

        /// <summary>
        /// Gets the description of the action that was performed by the user (can be null).
        /// </summary>
        public string ActionDescription { get; private set; }

        
        /// <summary>
        /// Gets the detailed description of the error that occoured while performing the user action.
        /// </summary>
        public string ErrorDescription { get; private set; }

        /// <summary>
        /// Gets the retry command.
        /// </summary>
        public string RetryCommand { get; private set; }

        /// <summary>
        /// Gets the parameter to hand over to the retry method used in the RetryCommand.
        /// </summary>
        public object Parameter { get; private set; }

        /// <summary>
        /// Gets the details command.
        /// </summary>
        public string DetailsCommand { get; private set; }

        #endregion
    }
}
