/*
 * A web exception that also records the session state at the point it was raised; without a
 * message it uses the base default text.
 */
using braraVio.Web.ComponentModel;

namespace braraVio.Web.Diagnostics {
    public class BraraVioWebSessionException : BraraVioWebException {
        #region Properties

        public WebSessionState State { get; private set; }

        #endregion

        #region Constructors

        public BraraVioWebSessionException(WebSessionState state) {
            State = state;
        }

        public BraraVioWebSessionException(WebSessionState state, string message)
            : base(message) {
            State = state;
        }

        #endregion
    }
}
