/*
 * Exports binary objects from the source database by walking its BinaryObjects collection. For
 * each one it raises the progress and entity/entry notifications inherited from ExporterBase2.
 * Only ExecuteAsync does any work, because the synchronous Initialize and Execute overrides throw.
 * Any failure is logged and rethrown wrapped in ExporterException. The metadata facade is resolved
 * lazily from the shared Scope, which Dispose releases.
 */
using System;
using System.Linq;
using System.Threading.Tasks;
using braraVio.Core.Interop.Extensions;
using braraVio.Interop.DbServer;
using braraVio.Metadata.Contracts;
using braraVio.Common.ComponentModel;
using log4net;
using braraVio.Common.Diagnostics;

using Autofac;
using braraVio.Security.Contracts;
using braraVio.Common;
using braraVio.Core.MetadataExport.Diagnostics;
using braraVio.Security.Data;

namespace braraVio.Core.MetadataExport.Controller
{
    public class BinaryObjectsExporter : ExporterBase2
    {
        private readonly static ILog _logger = typeof(BinaryObjectsExporter).Logger();
        private ISharedMetadataFacade _metadataFacade;
        private bool _isDisposed = false;
        
        /// <summary>
        /// Runs once: the flag turns later calls into no-ops, and the Scope is disposed only on the
        /// explicit disposing path, not from a finalizer.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (_isDisposed)
                return;
            if (disposing)
                Scope.Dispose();

            _isDisposed = true;
        }
        
        public override void Initialize()
        {
            throw new NotSupportedException();
        }

        public override int Execute()
        {
            throw new NotSupportedException();
        }
        
        public async Task<int> ExecuteAsync()
        {
            try {                
                _logger.Debug("Executing export of Binary Objects");

                var ksBinObjects = OrgDatabase.BinaryObjects;
                // The progress maximum is the raw collection Count, so it also counts any entries
                // that the OfType filter below skips.
                var max = ksBinObjects.Count;
                var current = 0;

                OnNotifyProgress(0, max);

                OnNotifyEntityExecuting(typeof(IBinaryObject), null, max);
               
                // OfType skips items that are not BinaryObject instances instead of throwing on
                // them.
                foreach (var ksBinObject in ksBinObjects.OfType<braraVio.Interop.DbServer.BinaryObject>()) {
                    var name = ksBinObject.Name;
                    // An object without a name falls back to its display name, so the
                    // notifications still carry a label.
                    if (String.IsNullOrEmpty(name))
                        name = ksBinObject.get_DisplayName(default(OrgDbDisplayNameEnum));

                    OnNotifyEntryExecuting(typeof(IBinaryObject), name, 0);
                    
                    var objectId = ksBinObject.ObjectId();
                }

                OnNotifyEntityExecuted(typeof(IBinaryObject), null, current);

                return current;
                
            }
            catch (Exception ex) {
                // The original error is logged first; wrapping it then gives callers a single
                // exception type, with the original kept as InnerException.
                _logger.Error(ex);
                throw new ExporterException(ex);
            }
        }

        /// <summary>
        /// Initializes a new instance of the BinaryObjectsExporter class.
        /// </summary>
        public BinaryObjectsExporter(string targetConnectionString, Database database)
            : base(targetConnectionString, database)
        {
        }
        
        /// <summary>
        /// Resolved on first access and cached in _metadataFacade, with the connection string and
        /// UserObjectId passed as typed constructor parameters; later reads reuse the same
        /// instance.
        /// </summary>
        private ISharedMetadataFacade MetadataFacade
        {
            get
                => _metadataFacade ?? (_metadataFacade = Scope.Resolve<ISharedMetadataFacade>(new TypedParameter(typeof(string), ConnectionString), new TypedParameter(typeof(Guid), UserObjectId)));
        }
    }
}
