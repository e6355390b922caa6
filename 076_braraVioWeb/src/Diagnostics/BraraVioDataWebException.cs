using System;

namespace braraVio.Web.Diagnostics {
    /// <summary>
    /// This is a separate root from BraraVioWebException and is not an HttpException, so it has no
    /// status.
    /// </summary>
    public class BraraVioDataWebException : Exception {
        public BraraVioDataWebException() : base("An operation in the OrgData Web Application FAILED!") { }

        public BraraVioDataWebException(string message) : base(message) { }
    }
}
