/*
 * Builds a tree of table, group, attribute and value nodes from the vMerkmaleDistinct view, and
 * marks records that match a list of attribute filters by rewriting rows in __Org_UserMarks2.
 * GetNodes reads every row for the current tenant in one query and nests them four levels deep,
 * rolling validity, obsolescence and counts up from values to attributes and groups. MarkRecords
 * turns the filters into a SQL condition, a CASE expression that maps each table to its user-marks
 * cookie, and a delete condition. It resets the affected tables, runs the delete and two inserts
 * through _dataReader, then switches those tables to show only marked records. Server.OrgDB and
 * Server.TenantNumber are read throughout, and every public method logs an error before rethrowing
 * it.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using log4net;
using braraVio.CRM.AttributeFilterWizard.Model;
using braraVio.Interop.DbServer;

namespace braraVio.CRM.AttributeFilterWizard.DbServer
{
    public class TableManager
    {
        #region Variables

        /// <summary>
        /// Runs every SQL statement in this class: scalar checks, the attribute read and the
        /// three-statement mark sequence.
        /// </summary>
        private readonly DataReader _dataReader;
        private readonly QueryBuilder _queryBuilder;

        #endregion

        #region Constructors

        public TableManager()
        {
            _dataReader = new DataReader();
            _queryBuilder = new QueryBuilder();
        }

        #endregion

        #region Public Methods

        public bool DbContainsViews()
        {           
            try
            {
                // Adds the counts of two named views, so the result is 2 only when both views
                // exist.
                var sqlCommand = $"select ((select count(*) from INFORMATION_SCHEMA.VIEWS where table_name = '{"vMerkmaleDistinct"}') + (select count(*) from INFORMATION_SCHEMA.VIEWS where table_name = '{"vMerkmaleGesamt"}'))";
                var result = _dataReader.Result(sqlCommand);

                // If either view is missing, the sum is 0 or 1 and the method returns false.
                if (result == 2)
                {
                    return true;
                }
                
                return false;
            }
            catch (Exception ex)
            {
                if (_log.IsErrorEnabled)
                {
                    _log.Error(ex.ToString());
                }

                throw ex;
            }
        }

        public List<NodeViewModel> GetNodes(bool showExpired)
        {
            var nodes = new List<NodeViewModel>();

            try
            {
                //Spalte TableDisplayName vorhanden?
                var ok = _dataReader.Result("SELECT IIF(COL_LENGTH('dbo.vMerkmaleDistinct', 'TableDisplayName') IS NULL, 0, 1)");                

                // When the TableDisplayName column is absent (ok == 0), null is selected in its
                // place so the column list keeps the same shape. The tenant test is bitwise: a row
                // matches when every bit of the current tenant number is set in its TenantNumber.
                // For example, tenant 4 matches a row with 6 (110 & 100 = 100) but not a row with
                // 3. Without showExpired, only Valid=1 rows are read.
                var sqlGetAttributes = $"SELECT TableName, Gruppe, Merkmal, Wert, Valid, Anzahl, AttributeObsolete, AttributeTableName, {(ok == 0 ? "null" : "TableDisplayName")} FROM vMerkmaleDistinct WHERE TenantNumber & {Server.TenantNumber} = {Server.TenantNumber} {(!showExpired ? "AND Valid=1" : "")}";
                var attributes = _dataReader.ReadAllAttributes(sqlGetAttributes);                

                // Distinct table names in order of first appearance. GroupBy in LINQ to Objects
                // keeps first-seen key order.
                foreach (var table in attributes.Select(x => x.TableName).GroupBy(x => x).Select(x => x.First()))
                {
                    // The node is named after the display name of the first row for this table.
                    // The table node itself gets no count and is always marked valid.
                    var nodeTable = new NodeViewModel()
                    {
                        Name = attributes.FirstOrDefault(x => x.TableName == table)?.TableDisplayName,
                        IsExpanded = true,
                        IsValid = true
                    };

                    // A table without a display name is dropped together with all of its groups,
                    // attributes and values.
                    if(!string.IsNullOrEmpty(nodeTable.Name))
                    {
                        nodes.Add(nodeTable);

                        foreach (var group in attributes.Where(x => x.TableName == table).Select(x => x.Group).GroupBy(x => x).Select(x => x.First()))
                        {
                            var nodeGroup = new NodeViewModel
                            {
                                Name = group                              
                            };

                            nodeTable.Children.Add(nodeGroup);

                            foreach (var attribute in attributes.Where(x => x.TableName == table && x.Group == group).Select(x => x.Attribute).GroupBy(x => x).Select(x => x.First()))
                            {
                                var nodeAttribute = new NodeViewModel
                                {
                                    Name = attribute                                  
                                };

                                nodeGroup.Children.Add(nodeAttribute);

                                // Each row for this table, group and attribute becomes one
                                // candidate value node.
                                foreach (var attributeValue in attributes.Where(x => x.TableName == table && x.Group == group.ToString() && x.Attribute == attribute))
                                {                                                                                            

                                    var nodeValue = new NodeViewModel
                                    {
                                        Name = attributeValue.Value,
                                        IsValid = attributeValue.IsValid,
                                        Count = attributeValue.Count,
                                        IsObsolete = attributeValue.IsObsolete,
                                        AttributeTableName = attributeValue.AttributeTableName
                                    };

                                    // Contains and IndexOf use NodeViewModel equality. When an
                                    // equal node is already present, the counts are merged: two
                                    // rows for the same value with counts 3 and 5 give one node
                                    // with 8.
                                    if (nodeAttribute.Children.Contains(nodeValue))
                                    {                                        
                                        nodeAttribute.Children[nodeAttribute.Children.IndexOf(nodeValue)].Count += nodeValue.Count;                                       
                                    }
                                    else
                                    {
                                        nodeAttribute.Children.Add(nodeValue);

                                        // Parent is set only on nodes that are added; a merged
                                        // node is discarded.
                                        nodeValue.Parent = nodeAttribute;
                                    }                                                                                                         
                                }
                                
                                nodeAttribute.Parent = nodeGroup;
                                // The attribute is valid if any value is valid, and obsolete only
                                // if every value is obsolete. Its count is the sum of its values.
                                // Children is never empty here, because the attribute came from at
                                // least one row and the first row is always added, so
                                // FirstOrDefault returns a node.
                                nodeAttribute.IsValid = nodeAttribute.Children.Where(x => x.IsValid).Count() > 0;
                                nodeAttribute.IsObsolete = nodeAttribute.Children.Where(x => !x.IsObsolete).Count() == 0;
                                nodeAttribute.Count = nodeAttribute.Children.Sum(x => x.Count);
                                nodeAttribute.AttributeTableName = nodeAttribute.Children.FirstOrDefault().AttributeTableName;
                            }

                            nodeGroup.Parent = nodeTable;
                            // The same roll-up as for attributes, one level higher, without
                            // AttributeTableName.
                            nodeGroup.IsValid = nodeGroup.Children.Where(x => x.IsValid).Count() > 0;
                            nodeGroup.IsObsolete = nodeGroup.Children.Where(x => !x.IsObsolete).Count() == 0;
                            nodeGroup.Count = nodeGroup.Children.Sum(x => x.Count);
                        }
                    }
                }               
            }
            catch (Exception ex)
            {
                if (_log.IsErrorEnabled)
                {
                    _log.Error(ex.ToString());
                }

                throw ex;
            }

            return nodes;
        }        

        public int MarkRecords(ObservableCollection<AttributeFilter> filterItems, bool andCondition)
        {
            var count = 0;

            try
            {
                var strHaving = string.Empty;                

                var strDeleteCookies = GetDeleteCookies(filterItems);

                var strMarkCookies = GetMarkCookies(filterItems);
                var strMarkCookiesAssembled = GetMarkCookies(filterItems, true);

                var strFilterCondition = GetFilterCondition(filterItems);

                if (andCondition)
                {
                    // In AND mode, the OR-joined filter condition yields one row per filter that a
                    // record matches. Grouping by record and table keeps only records matched by
                    // all n useful filters. For example, 3 filters give HAVING COUNT(*) > 2. With
                    // a single useful filter, no grouping is added.
                    if (filterItems.Where(x => x.IsUseless != true).Count() > 1)
                    {
                        strHaving = $"GROUP BY Related__Org_RecordNo, TableName HAVING COUNT(*) > {(filterItems.Where(x => x.IsUseless != true).Count())-1}";
                    }
                }

                var sqlCommandDeleteCookies = $"DELETE __Org_UserMarks2 WHERE {strDeleteCookies}";
                // This insert stores the related record numbers under each TableName's cookie, and
                // it is the only statement that uses the HAVING clause.
                var sqlCommandAddRecordsToCookie = $"INSERT INTO __Org_UserMarks2 (Cookie, RecordNo) (SELECT {strMarkCookies}, Related__Org_RecordNo FROM vMerkmaleGesamt WHERE {strFilterCondition} AND TenantNumber & {Server.TenantNumber} = {Server.TenantNumber} {strHaving})";
                // This insert stores the view's own __Org_RecordNo under each AttributeTableName's
                // cookie, so AND mode does not narrow it.
                var sqlCommandAddRecordsToAssembledCookie = $"INSERT INTO __Org_UserMarks2 (Cookie, RecordNo) (SELECT {strMarkCookiesAssembled}, __Org_RecordNo FROM vMerkmaleGesamt WHERE {strFilterCondition} AND TenantNumber & {Server.TenantNumber} = {Server.TenantNumber})";

                // The tables are unmarked and set to show all before the SQL runs. They are
                // switched to marked-only afterwards, so the display reflects the marks just
                // written.
                ShowAllRecords(filterItems);

                count = _dataReader.MarkRecords(sqlCommandDeleteCookies, sqlCommandAddRecordsToCookie, sqlCommandAddRecordsToAssembledCookie);

                ShowMarkedRecords(filterItems);
            }
            catch (Exception ex)
            {
                if (_log.IsErrorEnabled)
                {
                    _log.Error(ex.ToString());
                }

                throw ex;
            }

            return count;
        }       

        #endregion       

        #region Private Methods

        /// <summary>
        /// Produces one CASE branch per distinct table name, for example "(CASE WHEN TableName =
        /// 'A' THEN c1 WHEN TableName = 'B' THEN c2 END)". Here c1 and c2 are each table's
        /// SqlUserMarksCookie. Single quotes in names are doubled.
        /// </summary>
        private string GetMarkCookies(ObservableCollection<AttributeFilter> filterItems, bool attributeTable = false)
        {
            var strMarkCookies = string.Empty;

            IEnumerable<string> listTables;
            string tableString;
            
            if (!attributeTable)
            {
                tableString = "TableName";
                // Default mode maps the filter's Table values against the view's TableName column.
                listTables = filterItems.Select(x => x.Table).GroupBy(x => x).Select(x => x.First());
            } else
            {
                tableString = "AttributeTableName";
                listTables = filterItems.Select(x => x.AttributeTable).GroupBy(x => x).Select(x => x.First());
            }


            foreach (string table in listTables)
            {
                var cookie = Server.OrgDB.Tables[table].SqlUserMarksCookie;

                // The table name is quoted as an SQL literal. The cookie is inserted unquoted, as
                // the table object returns it.
                strMarkCookies += " " + $"WHEN {tableString} = '{table?.Replace("'", "''")}' THEN {cookie}";
            }

            return $"(CASE {strMarkCookies} END)";
        }

        private string GetDeleteCookies(ObservableCollection<AttributeFilter> filterItems)
        {
            var strDeleteCookies = string.Empty; // Cookie = 2097155 OR Cookie = 2097156

            // Table names come first, then attribute table names, each list deduplicated
            // separately. A name in both lists adds its cookie twice, and the conditions are
            // joined with OR.
            foreach (string table in filterItems.Select(x => x.Table).GroupBy(x => x).Select(x => x.First()).Concat(filterItems.Select(x => x.AttributeTable).GroupBy(x => x).Select(x => x.First())))
            {
                if (!string.IsNullOrEmpty(strDeleteCookies))
                {
                    strDeleteCookies += " OR ";
                }

                var cookie = Server.OrgDB.Tables[table].SqlUserMarksCookie;
                
                strDeleteCookies += $"Cookie = {cookie}";
            }

            return strDeleteCookies;
        }

        private static string GetFilterCondition(ObservableCollection<AttributeFilter> filterItems)
        {
            var strFilterCondition = string.Empty;            

            // An empty filter list returns an empty condition.
            if (filterItems.Count == 0)
            {
                return strFilterCondition;
            }

            foreach (var item in filterItems)
            {
                // Filters flagged IsUseless add nothing and are also left out of the AND count in
                // MarkRecords.
                if (item.IsUseless)
                {
                    continue;
                }

                if (!string.IsNullOrEmpty(strFilterCondition))
                {
                    strFilterCondition += " OR ";
                }

                // An empty Attribute or Value adds no test, so that filter matches every Merkmal
                // or Wert in its group.
                var attribute = !string.IsNullOrEmpty(item.Attribute) ? $"AND Merkmal ='{item.Attribute.Replace("'", "''")}'" : string.Empty;
                var value = !string.IsNullOrEmpty(item.Value) ? $"AND Wert ='{item.Value.Replace("'", "''")}'" : string.Empty;

                // Each filter becomes one parenthesised AND clause. It requires the valid flag to
                // equal the filter's IsValid, so a filter can target expired rows.
                strFilterCondition += $"(TableName='{item.Table.Replace("'", "''")}' AND Gruppe='{item.Group.Replace("'", "''")}' {attribute} {value} AND Valid ={(item.IsValid ? "1" : "0")})";
            }

            strFilterCondition = $"({strFilterCondition})";

            return strFilterCondition;
        }

        private void ShowAllRecords(ObservableCollection<AttributeFilter> filterItems)
        {
            try
            {
                // Only the filters' Table values are reset; attribute tables are left as they are.
                foreach (var table in filterItems.Select(x => x.Table).GroupBy(x => x).Select(x => x.First()))
                {
                    var orgTable = Server.OrgDB.Tables[table];

                    orgTable.SetShowMarked(true);
                    orgTable.SetShowNotMarked(true);
                    orgTable.UnmarkAll();
                }               
            }
            catch (Exception ex)
            {
                if (_log.IsErrorEnabled)
                {
                    _log.Error(ex.ToString());
                }

                throw ex;
            }
        }

        private void ShowMarkedRecords(ObservableCollection<AttributeFilter> filterItems)
        {
            try
            {
                var active = false;

                foreach (var table in filterItems.Select(x => x.Table).GroupBy(x => x).Select(x => x.First()))
                {                   
                    var orgTable = Server.OrgDB.Tables[table];

                    // Only the first distinct table becomes the application's active table.
                    if (!active)
                    {
                        Server.OrgApplication.ActiveTable = orgTable;

                        // The "ID" index is activated only when the table has a primary master and
                        // an index with that name exists.
                        if (orgTable.PrimaryMaster != null && orgTable.Indexes.IsItem("ID"))
                        {
                            orgTable.Indexes.SetActiveIndex("ID");
                        }

                        active = true;
                    }

                    orgTable.SetShowMarked(true);
                    orgTable.SetShowNotMarked(false);
                    // The marked-record count is repaired after the rows are written directly in
                    // SQL and unmarked rows are hidden.
                    orgTable.RepairMarkedRecCount();
                }
            }
            catch (Exception ex)
            {
                if (_log.IsErrorEnabled)
                {
                    _log.Error(ex.ToString());
                }

                throw ex;
            }
        }

        #endregion
        
        #region Logging

        /// <summary>
        /// One logger, named after the declaring type, is shared by all instances.
        /// </summary>
        private static readonly ILog _log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

        #endregion


    }
}
