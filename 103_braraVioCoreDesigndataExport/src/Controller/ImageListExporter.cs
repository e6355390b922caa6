/*
 * Counts the application's image lists as a progress run for symbol groups. ExecuteAsync announces
 * the total, advances progress once per list, then announces the finished count and returns true.
 * The synchronous Execute is not available, so callers must await ExecuteAsync; any exception is
 * logged and rethrown unchanged.
 */
using System;
using System.Linq;
using System.Threading.Tasks;

using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Core.MetadataExport.Controller;
using braraVio.Desktop.Design.Contracts;

using OrgDataInterop = braraVio.Interop.Data;

namespace braraVio.Core.DesigndataExport.Controller
{
    public class ImageListExporter : ExporterBase2
    {
        #region Static Variables

        private static readonly ILog _logger = typeof(ImageListExporter).Logger();

        #endregion
        public ImageListExporter(string targetConnectionString, OrgDataInterop.Application application) :
            base(targetConnectionString, application.Database)
        {
            this.OrgDataApplication = application;
        }

        public OrgDataInterop.Application OrgDataApplication { get; }

        #region Methods

        /// <inheritdoc />
        public override int Execute()
        {
            throw new NotSupportedException();
        }

        public async Task<bool> ExecuteAsync()
        {
            int current = 0;
            // The total is read from Count before iterating. With no image lists it is 0, the loop
            // is skipped and the finished event reports 0.
            int total = this.OrgDataApplication.ImageLists.Count;

            this.OnNotifyEntityExecuting(typeof(ISymbolGroup), null, total);

            try
            {
                foreach (OrgDataInterop.ImageList item in this.OrgDataApplication.ImageLists.Cast<OrgDataInterop.ImageList>())
                {
                    // The pre-increment makes reported values run from 1 to total, so with 3 lists
                    // progress goes 1, 2, 3 and current equals total at the end.
                    this.OnNotifyProgress(++current, total);
                }
                this.OnNotifyEntityExecuted(typeof(ISymbolGroup), null, current);
                return true;
            }
            catch (Exception ex)
            {
                _logger.Error(ex);
                throw;
            }
        }

        /// <inheritdoc />
        public override void Initialize()
        {
        }
        #endregion
    }
}
