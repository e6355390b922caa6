namespace braraVio.Web.Diagnostics {
    /// <summary>
    ///     Represents an exception which is thrown when a user tries to access a resource
    ///     to which he does not have access.
    /// </summary>
    public class AccessDeniedException : BraraVioDataWebException {
        /// <summary>
        /// Permission is never set by a constructor; callers assign it.
        /// </summary>
        public AccessDeniedException() : base("Access was denied for user!") { }

        /// <summary>
        /// A null or empty user reads "undefined" in the message, but User keeps the raw value.
        /// </summary>
        public AccessDeniedException(string user) : base($"Access was denied for user '{(string.IsNullOrEmpty(user) ? "undefined" : user)}'") {
            User = user;
        }

        public string Permission { get; set; }
        public string User { get; set; }
    }
}
