namespace braraVio.Web.Diagnostics {
    /// <summary>
    ///     Represents the exception which is thrown when no user could be found.
    /// </summary>
    public class NoBraraVioDataUserException : BraraVioDataWebException {
        /// <summary>
        /// The message is fixed and names no user. This derives from BraraVioDataWebException, so
        /// it carries no HTTP status.
        /// </summary>
        public NoBraraVioDataUserException() : base("No user found") { }
    }
}
