/*
 * Exports a source table's user marks and their marked record IDs into the shared metadata store.
 * ExportUserMarksAsync stores the record limit, walks the collection with progress reporting and
 * hands each mark to ExportUserMarkAsync. That method either reloads the mark previously exported
 * under its TargetObjectId property or builds a new one, refills its entries from the marked
 * records and saves it. Source COM objects are released after use; Execute and Initialize are not
 * supported.
 */
using System;
using System.Linq;
using System.Threading.Tasks;
using braraVio.Metadata.Contracts;
using braraVio.Interop.DbServer;
using braraVio.Core.Interop.Extensions;
using braraVio.Common;
using braraVio.Common.Interop;
using braraVio.Common.Contracts.ComponentModel;
using log4net;
using braraVio.Common.Diagnostics;
using TB.ComponentModel;
using Autofac;

namespace braraVio.Core.MetadataExport.Controller
{
    public class UserMarksExporter : ExporterBase2
    {
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(UserMarksExporter));

        /// <summary>
        /// Resolved lazily from the scope with the connection string and user object ID, then
        /// reused.
        /// </summary>
        private ISharedMetadataFacade MetadataFacade => _metadataFacade ?? (_metadataFacade = Scope.Resolve<ISharedMetadataFacade>(
            new TypedParameter(typeof(string), ConnectionString),
            new TypedParameter(typeof(Guid), UserObjectId)));

        private ISharedMetadataFacade _metadataFacade;

        /// <summary>
        /// 0 means no limit; a mark with more records than a nonzero limit is skipped entirely.
        /// </summary>
        public int LimitUserMarks { get; private set; }

        public async Task<int> ExportUserMarksAsync(ITableDetails targetTable, Table ksTable, int limitUserMarks)
        {
            OnNotifyEntityExecuting(typeof(IUserMarks), targetTable.Name, ksTable.UserMarks.Count);

            // Replaces the value given to the constructor for this and later exports.
            LimitUserMarks = limitUserMarks;
            var count = 0;

            var ksUserMarks = ksTable.UserMarks;
            var total = ksUserMarks.Count;

            OnSubProgressControl(ProgressControlAction.Show, Properties.Resources.Header_UserMarks, total);

            foreach (UserMark ksUserMark in ksUserMarks.Cast<UserMark>())
            {
                await ExportUserMarkAsync(targetTable, ksUserMark);
                OnNotifySubProgress(++count, total);
                ksUserMark.ReleaseIfComObject();
            }

            // The collection itself is released once every mark has been processed.
            ksUserMarks.ReleaseIfComObject(true);

            OnSubProgressControl(ProgressControlAction.Hide, Properties.Resources.Header_UserMarks, total);
            OnNotifyEntityExecuted(typeof(IUserMarks), targetTable.Name, count);
            return count;
        }

        public async Task ExportUserMarkAsync(ITableDetails targetTable, UserMark ksUserMark)
        {
            braraVio.Metadata.Shared.UserMark ngUserMark;

            var name = ksUserMark.Title;
            var staticTitle = ksUserMark.StaticTitle;
            var markedRecords = ksUserMark.MarkedRecords;
            var total = markedRecords.Length;

            // An ID written by a previous export lets the existing mark be updated instead of
            // created again.
            var objectIdFromExistingUserMark = GetObjectIdFromLegacyUserMark(ksUserMark);
            try
            {
                // Example: a limit of 500 with 800 marked records returns without saving; the
                // finally block still releases the COM objects.
                if (LimitUserMarks != 0 && LimitUserMarks < total)
                    return;

                // A reloaded mark keeps its name and title and only refreshes StaticTitle and
                // TitleExpression; if the stored ID finds no mark, a new one is built as in a
                // first export.
                if (objectIdFromExistingUserMark.HasValue && await MetadataFacade.GetUserMarkAsync(objectIdFromExistingUserMark.Value) is braraVio.Metadata.Shared.UserMark usermark)
                {
                    ngUserMark = usermark;
                    ngUserMark.StaticTitle = staticTitle;
                    ngUserMark.TitleExpression = ksUserMark.TitleExpression();
                }
                else
                {
                    ngUserMark = new braraVio.Metadata.Shared.UserMark
                    {
                        Name = name,
                        TableObjectId = targetTable.ObjectId,
                        Title = staticTitle,
                        TitleExpression = ksUserMark.TitleExpression()
                    };
                }

                // Entries are cleared so the saved mark holds just the current marked records, not
                // those from an earlier export.
                ngUserMark.Clear();

                if (total > 0)
                {
                    // With a limit from 1 to 1000 the loop bound is the smaller of limit and array
                    // length, e.g. limit 500 and 300 records gives 300; a limit of 0 or above 1000
                    // uses the full length.
                    var limit = LimitUserMarks <= 1000 && LimitUserMarks > 0 ? Math.Min(LimitUserMarks, markedRecords.GetLength(0)) : markedRecords.GetLength(0);
                    for (var i = 0; i < limit; i++)
                    {
                        var value = markedRecords.GetValue(i);
                        // Null slots are skipped; each value is parsed as a GUID after stripping
                        // surrounding braces, and Guid.Parse throws on anything else, ending this
                        // mark's export.
                        if (value != null)
                        {
                            ngUserMark.AddEntry(Guid.Parse(value.ToString().TrimStart('{').TrimEnd('}')));
                            value.ReleaseIfComObject();
                        }
                    }
                }


                await ExportTranslationsAsync(ngUserMark, MetadataFacade);
                await MetadataFacade.SaveAsync(ngUserMark);
            }
            finally
            {
                name.ReleaseIfComObject();
                ksUserMark.ReleaseIfComObject();
                markedRecords.ReleaseIfComObject(true);
            }
        }

        #region Helper methods

        /// <summary>
        /// Returns null when the property is absent or its value cannot be converted to a Guid, so
        /// a bad stored value falls back to creating a new mark.
        /// </summary>
        private static Guid? GetObjectIdFromLegacyUserMark(UserMark ksUserMark)
        {
            if (!ksUserMark.Properties.IsItem("TargetObjectId"))
                return null;

            var valueOfProp = ksUserMark.Properties["TargetObjectId"].Value;

            return valueOfProp.IsConvertibleTo<Guid>() ? valueOfProp.To<Guid>() : (Guid?)null;
        }

        #endregion

        public UserMarksExporter(string targetConnectionString, Database database, int limitUserMarks)
            : base(targetConnectionString, database)
        {
            LimitUserMarks = limitUserMarks;
        }

        /// <summary>
        /// Only the asynchronous export methods are supported; both overrides throw.
        /// </summary>
        public override int Execute()
        {
            throw new NotSupportedException();
        }

        public override void Initialize()
        {
            throw new NotSupportedException();
        }
    }
}
