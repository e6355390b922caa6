using System.Diagnostics.CodeAnalysis;
using braraVio.Web.ComponentModel;

namespace braraVio.Web.Diagnostics
{
    /// <summary>
    ///     CLASS: BraraVioWebSessionException
    /// </summary>
    [SuppressMessage ("ReSharper", "UnusedMember.Global")]
    public class BraraVioWebSessionException : BraraVioWebException
    {
        #region Public

        /// <summary>
        ///     Gets the state.
        /// </summary>
        /// <value>The state.</value>
        public WebSessionState State { get; private set; }

        #endregion

        #region Constructors

        /// <summary>
        ///     Initializes a new instance of the <see cref="BraraVioWebSessionException" /> class.
        /// </summary>
        /// <param name="state">The state.</param>
        public BraraVioWebSessionException(WebSessionState state)
        {
            // This constructor uses the base default message, so only State tells the cases apart.
            State = state;
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="BraraVioWebSessionException" /> class.
        /// </summary>
        /// <param name="state">The state.</param>
        /// <param name="message">The message.</param>
        public BraraVioWebSessionException(WebSessionState state, string message)
            : base(message)
        {
            // State is set only in constructors, so it cannot change after the exception is built.
            State = state;
        }

        #endregion
    }
}
