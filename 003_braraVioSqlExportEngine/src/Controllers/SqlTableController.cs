using log4net;
using braraVio.Common.Diagnostics;
using System.Linq;
using braraVio.Interop.DbServer;
using braraVio.Metadata.Contracts;
using braraVio.SqlExport.Engine.Model;

namespace braraVio.SqlExport.Engine.Controllers
{
    /// <summary>
    /// Provides a base export runner object that can be used to create an export unit.
    /// </summary>
    public class SqlTableController : SqlExportControllerBase
    {
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(SqlTableController));

        /// <summary>
        /// Overrides <see cref="SqlControllerBase.Logger"/>.
        /// </summary>
        protected override ILog Logger => _logger;

        /// <summary>
        /// The parent export controller the current table controller has been started from.
        /// </summary>
        public SqlExportController ParentController { get; }

        /// <summary>
        /// Points to the parent export runner object.
        /// </summary>
        public ExportRunner Runner { get; }

        /// <summary>
        /// Initializes a new instance of the <see cref="SqlTableController"/> class.
        /// </summary>
        /// <param name="exportRunner">The export runner the controller belongs to.</param>
        /// <param name="parentController">The parent export controller.</param>
        public SqlTableController(ExportRunner exportRunner, SqlExportController parentController)
            : base(exportRunner.Options)
        {
            // Options are taken from the runner, so this controller always uses the same export
            // options as its runner.
            Runner = exportRunner;
            ParentController = parentController;
        }
    }
}
