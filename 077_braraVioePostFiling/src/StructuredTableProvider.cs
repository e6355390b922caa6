/*
 * Builds an in-memory snapshot of the readable tables in the current session. It links them into a
 * parent/child tree through each table's primary master and collects the ancestors of search and
 * import tables. TakeSnapshot must run before any lookup. It clears all three maps, loads _tables,
 * flags tree-structure fields and wires Parent and Children. Only after that does it fill the
 * search and import ancestor maps, because they walk those Parent links. The lookup methods then
 * answer by table name, and several index the maps directly, which throws KeyNotFoundException for
 * unknown names.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Linq;
using System.Reflection;
using log4net;
using braraVio.ePost.Contracts;
using braraVio.ePost.Filing.Models;
using braraVio.Interop.DbServer;

namespace braraVio.ePost.Filing
{
	[Export]
	public sealed class StructuredTableProvider
	{
		/// <summary>
		/// Readable session tables keyed by name; each name holds one table.
		/// </summary>
		private readonly IDictionary<string, TableInfo> _tables;

		/// <summary>
		/// Ancestors of search tables keyed by name, filled by FindSearchMasterTables.
		/// </summary>
		private readonly IDictionary<string, TableInfo> _searchNodeTables;

		/// <summary>
		/// Ancestors of import tables keyed by name, filled by FindImportMasterTables.
		/// </summary>
		private readonly IDictionary<string, TableInfo> _importNodeTables;

		/// <summary>
		/// Persist variable whose value switches the tree-structure field check on.
		/// </summary>
		private const string EnabledTreeViewPersistVarName = @"OSOVW_ShowRecordStructures";

		/// <summary>
		/// Field property whose true-like value marks a table's tree-structure field.
		/// </summary>
		private const string TreeStructureFieldPropertyName = "OSOVW_IsPathField";

		private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		public StructuredTableProvider()
		{
			_tables = new Dictionary<string, TableInfo>();
			_importNodeTables = new Dictionary<string, TableInfo>();
			_searchNodeTables = new Dictionary<string, TableInfo>();
		}

		/// <summary>
		/// Set through MEF import. TakeSnapshot needs it, reading Session here and
		/// BackgroundSession in the helper steps.
		/// </summary>
		[Import]
		public ISessionProvider SessionProvider { get; private set; }

		private void Reset()
		{
			_tables.Clear();
			_searchNodeTables.Clear();
			_importNodeTables.Clear();
		}

		/// <summary>
		/// ensures consistent snapshot of licensed/configured tables within a single call
		/// </summary>
		public void TakeSnapshot()
		{
			// Clearing first lets each call rebuild the snapshot from scratch instead of adding to
			// the previous one.
			Reset();
			using (var releasePool = new ComReleasePool())
			{
				var session = SessionProvider.Session;
				var tables = releasePool.Infuse(session.Tables);
				// The query is lazy, so ContainsKey sees tables added in earlier iterations: a
				// repeated name keeps its first table, and tables without read rights are left
				// out.
				foreach (var table in tables.Cast<Table>()
					.Where(table => releasePool != null)
					.Select(table => releasePool.Infuse(table))
					.Where(t => !_tables.ContainsKey(t.Name))
					.Where(t => t.CanRead))
				{
					_tables.Add(table.Name, TableInfo.FromTable(table));
				}
			}
			// The order matters: parent links must exist before the two ancestor searches, which
			// follow Parent upward.
			CheckInternalTreeStructure();
			AssembleTreeStructure();
			FindSearchMasterTables();
			FindImportMasterTables();
		}

		/// <summary>
		/// Collects all hierarchy-table and master-table-branches that are related to import tables
		/// </summary>
		private void FindImportMasterTables()
		{
			// Each import table's Parent chain is climbed, adding every ancestor but not the table
			// itself; for a chain A→B→C, B and C are added once each.
			foreach (var importTable in ImportTables)
			{
				var parent = importTable;
				while (parent.Parent != null)
				{
					parent = parent.Parent;
					if (!_importNodeTables.ContainsKey(parent.Name))
						_importNodeTables.Add(parent.Name, parent);
				}
			}
		}

		/// <summary>
		/// Collects all hierarchy-table and master-table-branches that are related to search tables
		/// </summary>
		private void FindSearchMasterTables()
		{
			foreach (var searchTable in SearchTables)
			{
				var parent = searchTable;
				while (parent.Parent != null)
				{
					parent = parent.Parent;
					if (!_searchNodeTables.ContainsKey(parent.Name))
						_searchNodeTables.Add(parent.Name, parent);
				}
			}
		}

		private void AssembleTreeStructure()
		{
			// Tables are looked up again by name in the background session to read their primary
			// master.
			var session = SessionProvider.BackgroundSession;
			using (var releasePool = new ComReleasePool())
			{
				var tables = releasePool.Infuse(session.Tables);

				//go thru all tables that has been included previously for snapshot
				foreach (var table in Tables)
				{
					var t = releasePool.Infuse(tables[table.Name]);
					if (!t.CanRead) continue; //be assured that table can be read

					var masterTables = t.MasterTables;

					//get primary-master-table
					var pMasterTable = t.PrimaryMaster;
					if (null == pMasterTable)
						continue; //continue if no master 

					pMasterTable = releasePool.Infuse(pMasterTable);

					//assemble parent node by name
					var pMasterTableName = pMasterTable.Name;

					TableInfo pMasterTableTI;
					// The node maps are still empty at this point, so only tables in _tables can
					// become parents. A table whose primary master is not in the snapshot stays a
					// root.
					var isFound = TryFindTable(pMasterTableName, out pMasterTableTI);

					//hook new child node to its parent
					if (!isFound)
						continue;

					// Both directions of the link are set, making the parent's Children list the
					// reverse of Parent.
					table.Parent = pMasterTableTI;
					table.Parent.Children.Add(table);
				}
			}
		}

		private void CheckInternalTreeStructure()
		{
			var session = SessionProvider.BackgroundSession;
			using (var releasePool = new ComReleasePool())
			{
				var persistVars = releasePool.Infuse(session.Parser.PersistVars);

				// The whole check is skipped unless the persist variable exists and parses as
				// true; a value that cannot be parsed leaves enabled false.
				if (persistVars.IsItem(EnabledTreeViewPersistVarName))
				{
					var enabled = false;
					Boolean.TryParse(persistVars[EnabledTreeViewPersistVarName].Value.ToString(), out enabled);

					if (enabled)
					{

						var tables = releasePool.Infuse(session.Tables);

						//go thru all tables that has been included previously for snapshot
						foreach (var table in Tables)
						{
							var t = releasePool.Infuse(tables[table.Name]);
							if (!t.CanRead) continue; //be assured that table can be read

							foreach (Field field in t.Fields)
							{
								//exists a proerty signalling the existence of a tree structure
								if (field.Properties.IsItem(TreeStructureFieldPropertyName))
								{
									//interpretable as true
									var f = field.Properties[TreeStructureFieldPropertyName].Value.ToString();
									// Accepts "true" or "wahr" in any letter case, or exactly "1";
									// other values skip the field. If several fields qualify, the
									// last one's name is kept.
									if (f.ToLower() != "true" && f.ToLower() != "wahr" && f != "1") continue;

									table.HasTreeStructure = true;
									table.TreeStructureFieldName = field.Name;
								}
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Searches _tables, then the search ancestors, then the import ancestors, and the first
		/// match wins.
		/// </summary>
		public bool TryFindTable(string name, out TableInfo table)
		{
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

		/// <summary>
		/// Climbs from the named table, itself included, to the first table on the import branch,
		/// e.g. if A's parent B is an import ancestor, A yields B. Empty or null names throw
		/// ArgumentNullException, and names missing from _tables throw KeyNotFoundException from
		/// GetTable.
		/// </summary>
		public bool TryFindIntersection(string searchTableName, out TableInfo table)
		{
			if (string.IsNullOrEmpty(searchTableName))
				throw new ArgumentNullException("searchTableName");

			var tmpTable = GetTable(searchTableName);

			if (IsImportBranchTable(tmpTable.Name))
			{
				table = tmpTable;
				return true;
			}

			while (tmpTable.Parent != null)
			{

				tmpTable = tmpTable.Parent;

				//is a node in the import hierarchy
				if (!IsImportBranchTable(tmpTable.Name))
					continue;

				table = tmpTable;
				return true;
			}

			table = null;
			return false;
		}

		/// <summary>
		/// Indexes _tables directly, so names found only in the ancestor maps are not found here.
		/// </summary>
		public TableInfo GetTable(string tableName)
		{
			return _tables[tableName];
		}

		public bool IsSearchBranchTable(string tableName)
		{
			// && binds tighter than ||, so this is true for a snapshot table flagged as a search
			// table, or for any search ancestor.
			return _tables.ContainsKey(tableName) && _tables[tableName].IsSearchTable || _searchNodeTables.ContainsKey(tableName);
		}

		public bool IsImportBranchTable(string name)
		{
			// This test uses IsMessageImportTable, whereas the other import lookups test
			// IsImportTable.
			return _tables.ContainsKey(name) && _tables[name].IsMessageImportTable || _importNodeTables.ContainsKey(name);
		}

		public TableInfo GetImportBranchTable(string name)
		{
			if (string.IsNullOrEmpty(name))
			{
				Log.Debug("argumentnullexception will be thrown \"name\"");
				throw new ArgumentNullException("name");
			}
			// Otherwise it falls back to the import ancestor map, which throws
			// KeyNotFoundException for a name in neither.
			if (_tables.ContainsKey(name) && _tables[name].IsImportTable) return _tables[name];
			return _importNodeTables[name];
		}

		public TableInfo GetImportAncestorTable(string name)
		{
			if (string.IsNullOrEmpty(name))
			{
				Log.Debug("argumentnullexception will be thrown \"name\"");
				throw new ArgumentNullException("name");
			}

			return _importNodeTables[name];
		}

		public bool IsImportAncestorTable(string name)
		{
			if (string.IsNullOrEmpty(name))
			{
				Log.Debug("argumentnullexception will be thrown \"name\"");
				throw new ArgumentNullException("name");
			}

			return _importNodeTables.ContainsKey(name);
		}

		/// <summary>
		/// Roots are import tables or import ancestors without a parent. A table that is both is
		/// returned twice, since Concat keeps duplicates.
		/// </summary>
		public IEnumerable<TableInfo> GetImportRootTables()
		{
			var collection = _tables.Values.Where(x => x.IsImportTable).Concat(_importNodeTables.Values);
			return collection.Where(x => x.Parent == null);
		}

		public IEnumerable<TableInfo> ImportNodeTables
		{
			get { return _importNodeTables.Values; }
		}

		public IEnumerable<TableInfo> SearchNodeTables
		{
			get { return _searchNodeTables.Values; }
		}

		public IEnumerable<TableInfo> SearchTables
		{
			// These views filter lazily, so they reflect the maps at enumeration time, not at the
			// time of the call.
			get { return _tables.Values.Where(x => x.IsSearchTable); }
		}

		public IEnumerable<TableInfo> ImportTables
		{
			get { return _tables.Values.Where(x => x.IsImportTable); }
		}

		public IEnumerable<TableInfo> Tables
		{
			get { return _tables.Values; }
		}

		public bool IsSearchTable(string name)
		{
			return _tables.ContainsKey(name) && _tables[name].IsSearchTable;
		}

		public bool IsImportRootTable(string name)
		{
			var isImportTable = _tables.ContainsKey(name) && _tables[name].IsImportTable;

			// True for a parentless import ancestor, or for a parentless snapshot table flagged as
			// an import table.
			return _importNodeTables.ContainsKey(name) && _importNodeTables[name].Parent == null || isImportTable && _tables[name].Parent == null;
		}
	}
}
