/*
 * Builds an in-memory picture of the database's readable tables and answers structural questions
 * about them. TakeSnapshot clears all state, reads every readable table from the background
 * session into a snapshot and keys them by name. It then links each table to its primary master to
 * form a parent/child tree. After the tree exists, every ancestor of a search table is indexed in
 * _searchNodeTables and every ancestor of an import table in _importNodeTables, so branch and root
 * queries can match tables that are not search or import tables themselves. All queries read these
 * three dictionaries and reflect the last snapshot taken.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Interops;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Watches;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using braraVio.Interop.DbServer;

namespace braraVio.Outlook.Synchronisation.Managers.Filing
{
    internal sealed class StructuredTableProvider : IStructuredTableProvider<SearchConfiguration, ImportConfiguration>
    {
        #region braraVio: fields

        /// <summary>
        /// Holds all readable tables from the last snapshot, keyed by table name; if two snapshots
        /// share a name, the first one wins.
        /// </summary>
        private readonly IDictionary<string, ITableInfo<SearchConfiguration, ImportConfiguration>> _tables;
        /// <summary>
        /// Holds tables found above some search table in the tree, filled by FindSearchMasterTables
        /// and read by the search-branch queries.
        /// </summary>
        private readonly IDictionary<string, ITableInfo<SearchConfiguration, ImportConfiguration>> _searchNodeTables;
        /// <summary>
        /// Holds tables found above some import table in the tree, filled by FindImportMasterTables
        /// and read by the import-branch queries.
        /// </summary>
        private readonly IDictionary<string, ITableInfo<SearchConfiguration, ImportConfiguration>> _importNodeTables;

        private readonly IInstanceFactory _factory;

        #endregion

        #region braraVio: public constructors

        public StructuredTableProvider(ISessionProvider sessionProvider, IInstanceFactory factory)
        {
            SessionProvider = sessionProvider;
            _factory = factory;

            _tables = new Dictionary<string, ITableInfo<SearchConfiguration, ImportConfiguration>>();
            _importNodeTables = new Dictionary<string, ITableInfo<SearchConfiguration, ImportConfiguration>>();
            _searchNodeTables = new Dictionary<string, ITableInfo<SearchConfiguration, ImportConfiguration>>();
        }

        #endregion

        #region braraVio: public interface: properties

        public ISessionProvider SessionProvider { get; }

        public IEnumerable<ITableInfo<SearchConfiguration, ImportConfiguration>> ImportNodeTables => _importNodeTables.Values;

        public IEnumerable<ITableInfo<SearchConfiguration, ImportConfiguration>> SearchNodeTables => _searchNodeTables.Values;

        public IEnumerable<ITableInfo<SearchConfiguration, ImportConfiguration>> SearchTables => _tables.Values.Where(x => x.IsSearchTable);

        public IEnumerable<ITableInfo<SearchConfiguration, ImportConfiguration>> ImportTables => _tables.Values.Where(x => x.IsImportTable);

        public IEnumerable<ITableInfo<SearchConfiguration, ImportConfiguration>> Tables => _tables.Values;

        #endregion  

        #region braraVio: public interface: methods

        public async Task TakeSnapshot(IExecutionTimer timer)
        {
            // Clearing first makes a repeated call rebuild from scratch instead of merging with
            // stale entries.
            Reset();

            var db = SessionProvider.BackgroundSession;
            var snapshots = await BuildSnapshots(db);

            foreach (var snapshot in snapshots)
            {
                if (_tables.ContainsKey(snapshot.Name))
                    continue;

                var table = _factory.Create<ITableInfo<SearchConfiguration, ImportConfiguration>>().FromSnapshot(snapshot);
                _tables.Add(snapshot.Name, table);
            }

            // Order matters here: the master-table passes walk Parent links, which exist only once
            // AssembleTreeStructure has run.
            AssembleTreeStructure();
            FindSearchMasterTables();
            FindImportMasterTables();
        }

        #endregion

        #region braraVio: methods

        /// <summary>
        /// Returns false for unknown names rather than throwing, unlike GetTable.
        /// </summary>
        public bool IsSearchTable(string name) => _tables.ContainsKey(name) && _tables[name].IsSearchTable;

        public bool TryFindTable(string name, out ITableInfo<SearchConfiguration, ImportConfiguration> table)
        {
            try
            {
                // Looks in _tables first, then in the search and import ancestor indexes, and
                // returns the first match.
                if (_tables.ContainsKey(name))
                {
                    table = _tables[name];
                    return true;
                }

                if (_searchNodeTables.ContainsKey(name))
                {
                    table = _searchNodeTables[name];
                    return true;
                }

                if (_importNodeTables.ContainsKey(name))
                {
                    table = _importNodeTables[name];
                    return true;
                }

                table = null;
                return false;
            }
            catch (Exception)
            {
                table = null;
                return false;
            }
        }

        public bool TryFindIntersection(string searchTableName, out ITableInfo<SearchConfiguration, ImportConfiguration> table)
        {
            if (string.IsNullOrEmpty(searchTableName)) 
            {
                throw new ArgumentNullException(nameof(searchTableName));
            }

            // GetTable uses the indexer, so a name absent from _tables throws KeyNotFoundException
            // instead of returning false.
            var searchTable = GetTable(searchTableName);

            // Climbs the Parent chain, starting with the named table itself, and returns the first
            // table that lies on an import branch. Example: for the chain C → B → A where only A
            // is an import ancestor, C and B fail and A is returned. If none qualifies, the loop
            // ends at the root with false.
            while (true)
            {
                if (IsImportBranchTable(searchTable.Name))
                {
                    table = searchTable;
                    return true;
                }

                ITableInfo<SearchConfiguration, ImportConfiguration> parent;
                if ((parent = searchTable.Parent) != null)
                {
                    if (IsImportBranchTable(parent.Name))
                    {
                        table = parent;
                        return true;
                    }

                    searchTable = parent;
                    continue;
                }

                table = null;
                return false;
            }
        }

        public ITableInfo<SearchConfiguration, ImportConfiguration> GetTable(string tableName) => _tables[tableName];

        /// <summary>
        /// &amp;&amp; binds tighter than ||, so this is true for a search table in _tables or for
        /// any recorded ancestor of a search table.
        /// </summary>
        public bool IsSearchBranchTable(string tableName) =>
               _tables.ContainsKey(tableName) && _tables[tableName].IsSearchTable 
            || _searchNodeTables.ContainsKey(tableName);

        /// <summary>
        /// Only message or appointment import tables count here, plus any recorded ancestor of an
        /// import table.
        /// </summary>
        public bool IsImportBranchTable(string name) =>
               _tables.ContainsKey(name) && (_tables[name].IsMessageImportTable || _tables[name].IsAppointmentImportTable)
            || _importNodeTables.ContainsKey(name);

        public ITableInfo<SearchConfiguration, ImportConfiguration> GetImportBranchTable(string name)
        {
            if (string.IsNullOrEmpty(name))
            {
                throw new ArgumentNullException(nameof(name));
            }

            // Uses the broader IsImportTable check; otherwise it falls back to the ancestor index,
            // whose indexer throws KeyNotFoundException for an unknown name.
            if (_tables.ContainsKey(name) && _tables[name].IsImportTable)
            {
                return _tables[name];
            }

            return _importNodeTables[name];
        }

        public ITableInfo<SearchConfiguration, ImportConfiguration> GetImportAncestorTable(string name)
        {
            if (string.IsNullOrEmpty(name))
            {
                throw new ArgumentNullException(nameof(name));
            }

            // Throws KeyNotFoundException when the name is not an ancestor of any import table.
            return _importNodeTables[name];
        }

        public bool IsImportAncestorTable(string name)
        {
            if (string.IsNullOrEmpty(name))
            {
                throw new ArgumentNullException(nameof(name));
            }

            return _importNodeTables.ContainsKey(name);
        }

        /// <summary>
        /// Combines import tables and import ancestors, keeping only those without a Parent, which
        /// are the tops of import branches.
        /// </summary>
        public IEnumerable<ITableInfo<SearchConfiguration, ImportConfiguration>> GetImportRootTables() => _tables.Values.Where(x => x.IsImportTable).Concat(_importNodeTables.Values).Where(x => x.Parent == null);

        public bool IsImportRootTable(string name)
        {
            var isTable = _tables.ContainsKey(name) && _tables[name].IsImportTable;

            // True when the name is a parentless import ancestor, or a parentless table in _tables
            // whose IsImportTable is set.
            return _importNodeTables.ContainsKey(name) && _importNodeTables[name].Parent == null || isTable && _tables[name].Parent == null;
        }

        #endregion


        #region braraVio: Helpers

        private void Reset()
        {
            _tables.Clear();
            _searchNodeTables.Clear();
            _importNodeTables.Clear();
        }

        private void FindImportMasterTables()
        {
            // For each import table, adds every table above it up to the root, each name once.
            // Example: in the chain C → B → A with C an import table, B and A are added. A table
            // is added itself only if it sits above another import table.
            foreach (var importTable in ImportTables)
            {
                var parent = importTable;
                while (parent.Parent != null)
                {
                    parent = parent.Parent;
                    if (!_importNodeTables.ContainsKey(parent.Name))
                    {
                        _importNodeTables.Add(parent.Name, parent);
                    }
                }
            }
        }

        private void FindSearchMasterTables()
        {
            // Performs the same walk as FindImportMasterTables, applied to search tables.
            foreach (var importTable in SearchTables)
            {
                var parent = importTable;
                while (parent.Parent != null)
                {
                    parent = parent.Parent;
                    if (!_searchNodeTables.ContainsKey(parent.Name))
                    {
                        _searchNodeTables.Add(parent.Name, parent);
                    }
                }
            }
        }

        private void AssembleTreeStructure()
        {
            var db = SessionProvider.BackgroundSession;

            // Every COM object obtained in this method is passed through the pool, which is
            // disposed when the block ends.
            using (IComReleasePool comReleasePool = _factory.Create<IComReleasePool>())
            {
                Tables dbTables = comReleasePool.Infuse(db.Tables);

                foreach (var searchTable in Tables)
                {
                    // The live database table is looked up by the snapshot's name so its current
                    // master relationship can be read.
                    var dbTable = comReleasePool.Infuse(dbTables[searchTable.Name]);

                    if (!dbTable.CanRead)
                    {
                        continue;
                    }

                    var masters = dbTable.MasterTables;
                    var master = dbTable.PrimaryMaster;

                    // Tables without a primary master stay roots with no Parent.
                    if (master == null)
                    {
                        continue;
                    }

                    master = comReleasePool.Infuse(master);
                    var masterName = master.Name;

                    // The master is linked only if it was captured in the snapshot, meaning it was
                    // readable; otherwise the table stays parentless. This runs before the
                    // ancestor indexes are filled, so only _tables can match here.
                    if (TryFindTable(masterName, out ITableInfo<SearchConfiguration, ImportConfiguration> table))
                    {
                        // Sets the link in both directions; each table gets at most one parent,
                        // its primary master.
                        searchTable.Parent = table;
                        searchTable.Parent.Children.Add(searchTable);
                    }
                }
            }
        }

        private async Task<List<ITableSnapshot>> BuildSnapshots(Database database)
        {
            var snapshots = new List<ITableSnapshot>();
            using (IComReleasePool comReleasePool = _factory.Create<IComReleasePool>())
            {
                Tables tables = comReleasePool.Infuse(database.Tables);

                // Tables are read by zero-based index. Unreadable ones produce no snapshot and so
                // never appear in _tables.
                for (var index = 0; index < tables.Count; index++)
                {
                    var dbTable = comReleasePool.Infuse(tables[index]);
                    if(dbTable.CanRead)
                    {
                        var table = _factory.Create<ITableSnapshot>();

                        table.Name = dbTable.Name;
                        table.CanWrite = dbTable.CanWrite;
                        table.DisplayName = dbTable.get_DisplayName();
                        table.PrimaryMaster = dbTable.PrimaryMaster;

                        var properties = comReleasePool.Infuse(dbTable.Properties);

                        // Case-insensitive keys make later lookups of these property names
                        // independent of casing.
                        var propertiesDict = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
                        try
                        {
                            // Only these four named properties are copied. A missing property or a
                            // failing read is skipped silently, so the table still gets a
                            // snapshot, just with fewer entries.
                            if (properties.IsItem("SearchConfiguration"))
                            {
                                try
                                {
                                    propertiesDict["SearchConfiguration"] = properties["SearchConfiguration"].Value;
                                }
                                catch (Exception)
                                {
                                }
                            }
                            if (properties.IsItem("ImportConfiguration"))
                            {
                                try
                                {
                                    propertiesDict["ImportConfiguration"] = properties["ImportConfiguration"].Value;
                                }
                                catch (Exception)
                                {
                                }
                            }
                            if (properties.IsItem("OSOVW_ShowExpression"))
                            {
                                try
                                {
                                    propertiesDict["OSOVW_ShowExpression"] = properties["OSOVW_ShowExpression"].Value;
                                }
                                catch (Exception)
                                {
                                }
                            }
                            if (properties.IsItem("ItemName"))
                            {
                                try
                                {
                                    propertiesDict["ItemName"] = properties["ItemName"].Value;
                                }
                                catch (Exception)
                                {
                                }
                            }
                        }
                        catch (Exception)
                        {
                        }

                        table.Properties = propertiesDict;
                        snapshots.Add(table);
                    }
                }
            }

            return snapshots;
        }

        #endregion
    }
}
