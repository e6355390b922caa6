using System;
using System.Linq;
using System.Threading.Tasks;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Core.DesigndataExport.Extensions;
using braraVio.Core.MetadataExport.Controller;
using braraVio.Desktop.Design.Contracts;
using braraVio.Desktop.Design.Data;
using braraVio.Desktop.Design.Data.Model;
using braraVio.Interop.Data;

using OrgDataInterop = braraVio.Interop.Data;

namespace braraVio.Core.DesigndataExport.Controller
{
    /// <summary>
    /// The font exporter.
    /// </summary>
    public class FontExporter : ExporterBase2
    {
        #region Static Variables

        /// <summary>
        /// The _logger.
        /// </summary>
        private static readonly ILog _logger = typeof(FontExporter).Logger();

        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="FontExporter"/> class.
        /// </summary>
        /// <param name="targetConnectionString">
        /// The target connection string.
        /// </param>
        /// <param name="application">
        /// The application.
        /// </param>
        public FontExporter(string targetConnectionString, OrgDataInterop.Application application) :
            base(targetConnectionString, application.Database)
        {
            this.OrgDataApplication = application;
        }

        /// <summary>
        /// Gets the org data application.
        /// </summary>
        public OrgDataInterop.Application OrgDataApplication { get; }

        #region Methods

        /// <inheritdoc />
        public override int Execute()
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// The execute async.
        /// </summary>
        /// <returns>
        /// The <see cref="Task{Boolean}" />; <c>true</c> for OK; <c>false</c> for cancelled. Throws an exception
        /// otherwise.
        /// </returns>
        public async Task<bool> ExecuteAsync()
        {
            int current = 0;

            // The four standard fonts exported first are not in Fonts, so they are added to the
            // progress total.
            int total = this.OrgDataApplication.Fonts.Count + /*DefaultFonts*/4;

            try
            {
                this.OnNotifyEntityExecuting(typeof(ILayoutFont), null, total);

                // Standard fonts go first and are flagged as standard; the progress counter
                // advances once per font.
                await this.ExportFontAsync(this.OrgDataApplication.DefaultFonts.DynamicFont, true);
                this.OnNotifyProgress(++current, total);
                await this.ExportFontAsync(this.OrgDataApplication.DefaultFonts.EditableFont, true);
                this.OnNotifyProgress(++current, total);
                await this.ExportFontAsync(this.OrgDataApplication.DefaultFonts.ListFont, true);
                this.OnNotifyProgress(++current, total);
                await this.ExportFontAsync(this.OrgDataApplication.DefaultFonts.StaticFont, true);
                this.OnNotifyProgress(++current, total);

                foreach (Font item in this.OrgDataApplication.Fonts.Cast<Font>())
                {
                    await this.ExportFontAsync(item, false);
                    this.OnNotifyProgress(++current, total);
                }

                // Reports the number actually exported, which equals total only when every export
                // succeeded.
                this.OnNotifyEntityExecuted(typeof(ILayoutFont), null, current);

                return true;
            }
            catch (Exception ex)
            {
                // Errors are logged and rethrown, so the caller sees the failure and no completion
                // notification is sent.
                _logger.Error(ex);
                throw;
            }
        }

        /// <inheritdoc />
        public override void Initialize()
        {
        }

        /// <summary>
        /// The export font async.
        /// </summary>
        /// <param name="ksFont">
        /// The ks font.
        /// </param>
        /// <param name="isStandardFont">
        /// The is standard font.
        /// </param>
        private async Task ExportFontAsync(Font ksFont, bool isStandardFont)
        {
            string name = ksFont.Name;

            this.OnNotifyEntryExecuting(typeof(ILayoutFont), name, 0);

            // Each font is saved in its own context, so fonts saved before a failure stay stored.
            using (DesignDataContext context = new DesignDataContext(this.ConnectionString))
            {
                // Matching by name ignores case, so a font differing only in case updates the
                // stored entry instead of adding one.
                LayoutFont font = context.Fonts.FirstOrDefault(p => p.Name.Equals(name, StringComparison.OrdinalIgnoreCase));
                ((LayoutFont)ksFont.FromKeyStorage(font, isStandardFont, this.Scope)).Save(context);

                await context.SaveChangesAsync();
            }

            this.OnNotifyEntryExecuted(typeof(ILayoutFont), name, 0);
        }

        #endregion
    }
}
