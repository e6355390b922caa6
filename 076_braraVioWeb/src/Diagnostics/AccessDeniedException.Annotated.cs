using System.Diagnostics.CodeAnalysis;

namespace braraVio.Web.Diagnostics
{
    /// <summary>
    ///     Exception for Access denied.
    /// </summary>
    [SuppressMessage("ReSharper", "UnusedMember.Global")]
    public class AccessDeniedException : BraraVioDataWebException
    {
        #region Public

        /// <summary>
        ///     Gets or sets the permission.
        /// </summary>
        /// <value>permission</value>
        public string Permission { get; set; }

        /// <summary>
        ///     Gets or sets the user.
        /// </summary>
        /// <value>The user.</value>
        public string User { get; set; }

        #endregion

        #region Constructors

        /// <summary>
        ///     Initializes a new instance of the <see cref="AccessDeniedException" /> class.
        /// </summary>
        public AccessDeniedException()
            : base("Access was denied for user!")
        {
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="AccessDeniedException" /> class.
        /// </summary>
        /// <param name="user">The user.</param>
        public AccessDeniedException(string user)
            : base($"Access was denied for user '{(string.IsNullOrEmpty(user) ? "undefined" : user)}'")
        {
            // User keeps the raw argument, which may be null or empty, while the message shows
            // "undefined" in that case.
            User = user;
        }

        #endregion
    }
}
