/*
 * Tracks database tables for the current selection and turns their current records into root
 * selection entries. Init collects table descriptors. OnCreated must come after Init to see them:
 * it opens each named table from the session, registers it in a shared COM release pool and
 * subscribes to it before the base creation logic runs. GenerateMatches handles each table name
 * once and builds at most one record entry per table, using a placeholder when an import table has
 * no record. OnTableChanged reacts only to inserts or deletes by scheduling a refresh on the UI
 * dispatcher, and DisposeManaged unsubscribes and releases the pooled tables.
 */
namespace braraVio.Outlook.Synchronisation.UIInfrastructure.ViewModels.Contexts
{
    #region Using Directives

    using braraVio.Interop.DbServer;
    using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
    using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;
    using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Filing;
    using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Interops;
    using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
    using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
    using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Filing;
    using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
    using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.BraraVio;
    using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
    using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;
    using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
    using System;
    using System.Collections.Generic;
	using System.Linq;
	using System.Windows;
    #endregion

    /// <summary>
    /// Represents an implementation of the <see cref="ISelectionTracker{TSearchResult,TSearchConfiguration,TImportConfiguration}"/> interface.
    /// </summary>
    internal sealed partial class SelectionTracker : RootSelectionStep, ISelectionTracker<GroupInfo, SearchConfiguration, ImportConfiguration>
    {
        #region Constants

        /// <summary>
        /// The table name that refers to an unlinked appointment.
        /// </summary>
        private const string UnlinkedAppointmentTableName = "calA_Termine";
        #endregion

        #region Fields
        private readonly ISessionProvider _sessionProvider;
        /// <summary>
        /// Holds the table COM objects opened in OnCreated; it is created in the constructor and
        /// disposed in DisposeManaged, which releases them together.
        /// </summary>
        private readonly IComReleasePool _pool;
        /// <summary>
        /// Descriptors as passed to Init, with duplicates kept; only GenerateMatches filters them
        /// by name.
        /// </summary>
        private readonly IList<ITableInfo<SearchConfiguration, ImportConfiguration>> _tableInfos = new List<ITableInfo<SearchConfiguration, ImportConfiguration>>();
        /// <summary>
        /// Live table objects opened in OnCreated, one per entry in _tableInfos, so a name listed
        /// twice is opened twice.
        /// </summary>
        private readonly IList<braraVio.Interop.DbServer.Table> _tables = new List<braraVio.Interop.DbServer.Table>();
        #endregion
        #region Constructors
        public SelectionTracker(
            ISessionProvider sessionProvider,
            IInstanceFactory factory,
            IFocusRecordCommand focusRecordCommand)
            : base(factory, focusRecordCommand)
        {
            _sessionProvider = sessionProvider;
            // The pool comes from the factory rather than from the constructor arguments, so this
            // tracker owns it and disposes it itself.
            _pool = factory.Create<IComReleasePool>();
            // The base Init runs with null here in the constructor, before the table Init below
            // can supply any descriptors.
            base.Init(null);
        }
        #endregion

        #region ISelectionTracker Implementation

        /// <inheritdoc />
        public void Init(IEnumerable<ITableInfo<SearchConfiguration, ImportConfiguration>> tables)
        {
            // Appends rather than replaces, so repeated calls add up. Tables added after OnCreated
            // are not opened or subscribed, though GenerateMatches still sees them.
            _tableInfos.AddRange(tables);
        }
        #endregion
        #region SelectionStep Overrides

        /// <inheritdoc />
        public override void OnCreated()
        {
            // Looks each descriptor up by name in the session's table collection and pools it, so
            // the table objects are released when _pool is disposed.
            _tables.AddRange(_tableInfos.Select(x => _pool.Infuse(_sessionProvider.Session.Tables[x.Name])));
            // Runs SubscribeToTable for every tracked table before the base creation logic, so that logic sees
            // the tables already prepared.
            _tables.ForEach(SubscribeToTable);
            base.OnCreated();
        }

        #endregion
        #region SelectionObject Overrides

        /// <inheritdoc />
        protected override IList<IRootSeletion<GroupInfo>> GenerateMatches()
        {
            var collection = new List<IRecordInfo<GroupInfo>>();
            var manager = Factory.Create<IStructuredTableProvider<SearchConfiguration, ImportConfiguration>>();
            var isMessageContext = IsMessageContext();

            // Distinct with the name comparer keeps the first descriptor per name: infos named A,
            // A and B give two passes, and the IsImportTable flag of the first A decides the
            // empty-table case.
            foreach (var info in _tableInfos.Distinct(Comparer))
            {
                // The table is fetched anew on each pass through GetTableWithCleanUp rather than
                // taken from _tables.
                var table = _sessionProvider.Session.GetTableWithCleanUp(info.Name, Factory);

                // The name check ignores case, so for a message selection both calA_Termine and
                // CALA_TERMINE get no entry.
                if (isMessageContext && string.Equals(table.Name, UnlinkedAppointmentTableName, StringComparison.InvariantCultureIgnoreCase))
                {
                    continue;
                }

                // Tables that the structured table provider does not report as import branch
                // tables are left out.
                if (!manager.IsImportBranchTable(table.Name))
                {
                    continue;
                }

                // Eof means the table has no current record: import tables still get a placeholder
                // entry, and other tables get none.
                if (table.Eof)
                {
                    if (!info.IsImportTable)
                    {
                        continue;
                    }

                    var surrogate = GenerateEmptyRecordSurrogate(table);
                    collection.Add(surrogate);
                    continue;
                }

                // A short-lived pool releases the label and type queries when this block ends.
                using (var pool = Factory.Create<IComReleasePool>())
                {
                    var rqLabel = pool.Infuse(table.GetRecordLabelPrq());
                    var rqType = pool.Infuse(table.GetRecordTypePrq("Datensatz"));
                    var occurrence = Factory.Create<IRecordInfo<GroupInfo>>();
                    // Both queries are evaluated with the enum's zero value, and a result that is
                    // not a string becomes null through the as cast.
                    occurrence.ItemName = rqType.Evaluate(default(OrgDbFieldEvalModesEnum)) as string;
                    occurrence.ItemExpression = rqLabel.Evaluate(default(OrgDbFieldEvalModesEnum)) as string;
                    occurrence.TableName = table.Name;
                    // The entry records the table's current record, so each table contributes at
                    // most one entry.
                    occurrence.RecordOid = table.RecordOid;
                    collection.Add(occurrence);
                }
            }

            // Each record becomes a root selection entry initialised with the record and this
            // tracker, and ToArray fixes the result so later changes to collection cannot affect
            // it.
            return collection.Select(x =>
            {
                var tracker = Factory.Create<IRootSeletion<GroupInfo>>();
                tracker.Init(x, this);
                return tracker;
            }).ToArray();
        }

        /// <inheritdoc />
        protected override void DisposeManaged()
        {
            // The base cleanup runs first, as DisposeManaged requires, then UnsubscribeFromTable runs per table
            // before the pool releases them.
            base.DisposeManaged();
            _tables?.ForEach(UnsubscribeFromTable);
            _pool?.Dispose();
        }

        #endregion

        #region Helpers

        /// <summary>
        /// We need to take searching for non linked appointments into account which otherwise could not be foud, because they have no associated record.
        /// </summary>
        ///
        /// <returns>
        /// true, for non linked appointments to detected, yet false otherwise
        /// </returns>
        private bool IsMessageContext()
        {
            // Only the first IFileable across all selection sources decides the data type. With no
            // context factory, no sources or no fileable element the value is null, and the method
            // returns false.
            var dataType = ContextFactory?.SelectionSources?
                .SelectMany(x => x.SelectedElements)
                .OfType<IFileable>()
                .Select(x => x.DataType)
                .FirstOrDefault();

            // Case is ignored, so braraVio.message also counts as a message.
            return string.Equals(dataType, "braraVio.Message", StringComparison.InvariantCultureIgnoreCase);
        }
        #endregion

        #region Function Members

        /// <summary>
        /// Generates an empty record surrogate in case the database structure does not yet hold a `Datensatz` holder.
        /// </summary>
        ///
        /// <param name="table">
        /// Defines the table that lacks a record.
        /// </param>
        ///
        /// <returns>
        /// Record information object.
        /// </returns>
        private IRecordInfo<GroupInfo> GenerateEmptyRecordSurrogate(Table table)
        {
            // Only the type query is needed here, because the label is replaced by the
            // NoRootRecord resource text and the record id by an empty string.
            using (var pool = Factory.Create<IComReleasePool>())
            {
                var rqType = pool.Infuse(table.GetRecordTypePrq("Datensatz"));
                var occurrence = Factory.Create<IRecordInfo<GroupInfo>>();
                occurrence.ItemName = rqType.Evaluate(default(OrgDbFieldEvalModesEnum)) as string;
                occurrence.ItemExpression = ResourcesDecoder.NoRootRecord;
                occurrence.TableName = table.Name;
                occurrence.RecordOid = string.Empty;
                return occurrence;
            }
        }

        #endregion

        /// <summary>
        /// One shared comparer instance serves every Distinct call, since it keeps no state.
        /// </summary>
        private static readonly TableNameComparer Comparer = new TableNameComparer();
        private void OnTableChanged(OrgDbTableChangedEnum e)
        {
            // A change carrying neither the Inserted nor the Deleted flag is ignored. A value that
            // combines Inserted with other flags still passes, because only those bits are tested.
            if (!e.HasFlag(OrgDbTableChangedEnum.Inserted) && !e.HasFlag(OrgDbTableChangedEnum.Deleted))
            {
                return;
            }

            // InvokeAsync queues RefreshMatches on the application's UI dispatcher and returns
            // without waiting, so the refresh runs on the UI thread without blocking this handler.
            Application.Current.Dispatcher.InvokeAsync(RefreshMatches);
        }
        /// <summary>
        /// Opens a table by its descriptor name and registers it with the tracker's pool, the same
        /// steps OnCreated performs for each descriptor.
        /// </summary>
        private Table GetPooledTable(ITableInfo<SearchConfiguration, ImportConfiguration> info)
        {
            return _pool.Infuse(_sessionProvider.Session.Tables[info.Name]);
        }
        private sealed class TableNameComparer : IEqualityComparer<ITableInfo<SearchConfiguration, ImportConfiguration>>
        {
            public bool Equals(ITableInfo<SearchConfiguration, ImportConfiguration> x, ITableInfo<SearchConfiguration, ImportConfiguration> y)
            {
                // Names compare with ordinal, case-sensitive equality, so A and a count as
                // different tables, unlike the case-insensitive check for the appointment table.
                return x.Name == y.Name;
            }

            public int GetHashCode(ITableInfo<SearchConfiguration, ImportConfiguration> obj)
            {
                // The hash uses the same Name as Equals, so equal descriptors land in one bucket;
                // a null Name throws here.
                return obj.Name.GetHashCode();
            }
        }
    }
}
