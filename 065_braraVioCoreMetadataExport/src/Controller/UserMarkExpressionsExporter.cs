/*
 * Exports a source table's user mark expressions into the shared metadata store, one expression at
 * a time. ExecuteAsync walks the table's collection, renames titles that repeat ignoring case,
 * reports progress and releases each source item if it is a COM object.
 * ExportUserMarkExpressionAsync copies fields and properties, saves through the lazily resolved
 * facade and writes the new object ID back onto the source expression. The duplicate dictionary
 * and MRU counter live on the instance, so renaming spans every table exported through the same
 * exporter; the synchronous Execute is not supported.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Threading.Tasks;
using braraVio.Metadata.Contracts;
using braraVio.Interop.DbServer;
using braraVio.Core.Interop.Extensions;
using braraVio.Common;
using braraVio.Common.Extensions;
using braraVio.Common.Interop;
using braraVio.Common.Contracts.ComponentModel;
using log4net;
using braraVio.Common.Diagnostics;
using TB.ComponentModel;
using Autofac;

namespace braraVio.Core.MetadataExport.Controller
{
    public class UserMarkExpressionsExporter : ExporterBase2
    {
        /// <summary>
        /// Maps each title seen so far, upper-cased invariantly, to how many repeats of it have
        /// been renamed; a first occurrence is stored with 0.
        /// </summary>
        private readonly Dictionary<string, int> _umexDuplicates = new Dictionary<string, int>();
        /// <summary>
        /// Counts renamed MRU titles across all tables handled by this instance, apart from the
        /// per-title counts.
        /// </summary>
        private int _mruDuplicateCount;

        public UserMarkExpressionsExporter(string targetConnectionString, Database database)
            : base(targetConnectionString, database)
        {
        }

        /// <summary>
        /// Resolved from the Autofac scope on first use with the target connection string and user
        /// object ID, then reused for every save.
        /// </summary>
        private ISharedMetadataFacade MetadataFacade => _metadataFacade ?? (_metadataFacade = Scope.Resolve<ISharedMetadataFacade>(
            new TypedParameter(typeof(string), ConnectionString),
            new TypedParameter(typeof(Guid), UserObjectId)));

        private ISharedMetadataFacade _metadataFacade;

        public override int Execute()
        {
            // Only the asynchronous per-table entry point is supported.
            throw new NotSupportedException();
        }

        /// <summary>
        /// Returns the number of expressions exported; an exception from any single export
        /// propagates out and ends the loop.
        /// </summary>
        public async Task<int> ExecuteAsync(braraVio.Metadata.Shared.TableDescriptor targetTable, Table ksTable)
        {
            OnNotifyEntityExecuting(typeof(IUserMarkExpressions), targetTable.Name, ksTable.UserMarkExpressions.Count);

            var total = ksTable.UserMarkExpressions.Count;

            OnSubProgressControl(ProgressControlAction.Show, Properties.Resources.Header_UserMarkExpressions, total);

            var count = 0;
            foreach (UserMarkExpression ksExpression in ksTable.UserMarkExpressions.Cast<UserMarkExpression>())
            {
                var title = ksExpression.Title;
                // Trace: titles "Price", "price", "PRICE" in that order are exported as "Price",
                // "price1" and "PRICE2"; the first is recorded with 0 and keeps its name.
                if (!_umexDuplicates.ContainsKey(title.ToUpperInvariant()))
                {
                    _umexDuplicates.Add(title.ToUpperInvariant(), 0);
                }
                else
                {
                    var orgName = title;
                    // The incremented count is stored back before use, so each further repeat gets
                    // the next number.
                    var number = _umexDuplicates[title.ToUpperInvariant()];
                    _umexDuplicates[title.ToUpperInvariant()] = ++number;
                    // Any title starting with "MRU" in any case collapses to "MRU" plus a
                    // number counted over all MRU titles, e.g. a second "MRU_Last" becomes "MRU1".
                    if (title.StartsWith("MRU", StringComparison.OrdinalIgnoreCase))
                    {
                        title = "MRU";
                        number = ++_mruDuplicateCount;
                    }
                    title = $"{title}{number}";
                    OnUserMessage(string.Format(Properties.Resources.Warning_UME_DuplicateFound3, targetTable.Name, orgName, title), Data.Contracts.ComponentModel.UserMessageSeverity.Warning);
                    // The chosen title is recorded on the source expression as TargetTitle; first
                    // occurrences get no such property.
                    SetTargetTitleProperty(ksExpression, title);
                }

                // Export uses the possibly renamed title, not ksExpression.Title.
                await ExportUserMarkExpressionAsync(targetTable, ksExpression, title);
                OnNotifySubProgress(++count, total);
                // Released only after the export has finished reading from it.
                ksExpression.ReleaseIfComObject();
            }
            OnSubProgressControl(ProgressControlAction.Hide, Properties.Resources.Header_UserMarkExpressions, total);
            OnNotifyEntityExecuted(typeof(IUserMarkExpressions), targetTable.Name, count);
            return count;
        }

        public async Task ExportUserMarkExpressionAsync(braraVio.Metadata.Shared.TableDescriptor targetTable, UserMarkExpression ksExpression, string title)
        {
            OnNotifyEntryExecuting(typeof(IUserMarkExpression), title, 0);
            try
            {
                var ngUserMarkExpression = new braraVio.Metadata.Shared.UserMarkExpression(){MarkingTable = targetTable};
                ngUserMarkExpression.Name = title;
                ngUserMarkExpression.Expression = ksExpression.Expression();
                ngUserMarkExpression.Position = ksExpression.ItemIndex;
                ngUserMarkExpression.TitleExpression = ksExpression.TitleExpression();
                ngUserMarkExpression.StaticTitle = ksExpression.StaticTitle;

                // Source properties are copied onto the new object before translations are
                // exported and the object is saved.
                ParseProperties(ngUserMarkExpression, ksExpression.Properties.OfType<Property>());
                await ExportTranslationsAsync(ngUserMarkExpression, MetadataFacade);
                await MetadataFacade.SaveAsync(ngUserMarkExpression);
                // ObjectId is read only after the save and written back without braces as the
                // source's TargetObjectId property.
                SetTargetObjectIdProperty(ksExpression, ngUserMarkExpression.ObjectId.ToStringWithoutBraces());
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED processing a UserMarkExpression");
                // The error is logged and rethrown, so the executed notification below is reached
                // only on success.
                throw;
            }
            OnNotifyEntryExecuted(typeof(IUserMarkExpression), title, 0);
        }

        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(UserMarkExpressionsExporter));

        #region Helper methods

        /// <summary>
        /// Overwrites the property when present, otherwise creates it, so repeated exports of the
        /// same source replace the stored ID.
        /// </summary>
        private static void SetTargetObjectIdProperty(UserMarkExpression ksMarkExpression, string objectId)
        {
            if (ksMarkExpression.Properties.IsItem("TargetObjectId"))
                ksMarkExpression.Properties["TargetObjectId"].Value = objectId;
            else
                ksMarkExpression.Properties.Create("TargetObjectId", objectId);
        }

        /// <summary>
        /// Same update-or-create pattern, used for the renamed title.
        /// </summary>
        private static void SetTargetTitleProperty(UserMarkExpression ksMarkExpression, string title)
        {
            if (ksMarkExpression.Properties.IsItem("TargetTitle"))
                ksMarkExpression.Properties["TargetTitle"].Value = title;
            else
                ksMarkExpression.Properties.Create("TargetTitle", title);
        }

        #endregion

        /// <summary>
        /// Nothing to set up; the exporter's state is initialised at construction.
        /// </summary>
        public override void Initialize()
        {
        }
    }
}
