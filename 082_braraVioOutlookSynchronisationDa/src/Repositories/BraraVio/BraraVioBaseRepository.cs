/*
 * Exposes a settable Database and Table for repositories to work against, and keeps the COM
 * release pool passed in at construction so that derived repositories can hand the COM objects
 * they fetch to it.
 */
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Interops;

namespace braraVio.Outlook.Synchronisation.DataAccess.Repositories.BraraVio
{
    internal abstract class BraraVioBaseRepository : IBraraVioBaseRepository
    {
        protected readonly IComReleasePool ComReleaseObjectManager;

        protected BraraVioBaseRepository(IComReleasePool comReleaseObjectManager) 
            => ComReleaseObjectManager = comReleaseObjectManager;
        
        #region IBraraVioBaseRepository Implementation
        /// <inheritdoc/>
        public virtual Database Database { get; set; }

        /// <inheritdoc/>
        public virtual Table Table { get; set; }

        #endregion Implementation

    }
}
