using System;
using System.Runtime.InteropServices;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.OrgDataFacade.Public.Proxy;
using Remoting = System.Runtime.Remoting.Messaging;

namespace braraVio.OrgDataFacade.Model
{
    /// <summary>
    /// Class providing session information of the current application's instance.
    /// </summary>
    public class OrgDataSessionInfo
    {
        #region Static Fields

        private static readonly ILog _logger = LogManager.GetLogger(typeof(OrgDataSessionInfo));

        #endregion Static Fields

        #region Public Methods

        /// <summary>
        /// Initializes the session information from the specified binary data.
        /// </summary>
        /// <param name="bindata">The binary data.</param>
        public void Initialize(string bindata)
        {
            // A null input is ignored and nothing is allocated.
            if (bindata == null) { return; }

            try
            {
                // The unmanaged copy must always be released, so the freeing call sits in the
                // inner finally.
                var pointer = Marshal.StringToHGlobalAuto(bindata);

                try
                {
                    // Only the size of AppSessionData is computed, and the result is not used.
                    SLength();
                }
                finally
                {
                    Marshal.FreeHGlobal(pointer);
                }
            }
            catch (Exception e)
            {
                // Errors are logged and swallowed, so Initialize never throws to its caller.
                _logger.Error(e, "Invalid conversion!");
            }
        }

        #endregion Public Methods

        #region Private Methods

        /// <summary>
        /// Handlers the specified headers.
        /// </summary>
        /// <param name="headers">The headers.</param>
        /// <returns>
        /// Implicitly returns null.
        /// </returns>
        private object Handler(Remoting.Header[] headers)
        {
            return null;
        }

        /// <summary>
        /// Gets the size of the session data structure.
        /// </summary>
        /// <returns>The size in bytes.</returns>
        private static unsafe int SLength()
        {
            return sizeof(AppSessionData);
        }

        #endregion Private Methods
    }
}
