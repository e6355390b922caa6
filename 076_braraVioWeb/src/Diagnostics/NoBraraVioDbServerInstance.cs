namespace braraVio.Web.Diagnostics {
    /// <summary>
    ///     Represents an exception which is thrown when no OrgDbServer instance could be retrieved.
    /// </summary>
    public class NoBraraVioDbServerInstance : BraraVioDataWebException {
        /// <summary>
        /// The message is fixed and asks whether the connection string is valid.
        /// </summary>
        public NoBraraVioDbServerInstance() : base(
            "No OrgDbServer instance has been found in the OrgDataWeb database. Is the connection string valid?") {
        }
    }
}
