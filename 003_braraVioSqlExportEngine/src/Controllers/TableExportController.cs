using ADODB;
using log4net;
using braraVio.Common;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Common.Interop;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Interop.DbServer;
using braraVio.Metadata.Contracts;
using braraVio.SqlExport.Engine.Model;
using braraVio.SqlExport.Engine.Properties;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using static braraVio.SqlExport.Engine.Properties.Resources;

namespace braraVio.SqlExport.Engine.Controllers
{
    /// <summary>
    /// Provides export methods for exporting object database presentations to MS SQL Server.
    /// </summary>
    public class TableExportController : SqlControllerBase
    {
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(TableExportController));

        /// <summary>
        /// The connection string used to establish new database connections.
        /// </summary>
        private string _connectionString;

        /// <summary>
        /// Contains the list of field expressions used for retrieving the values of the source table.
        /// </summary>
        private IList<string> _descriptors;

        /// <summary>
        /// Defines the count of records retrieved from the source table with each step.
        /// </summary>
        private const int _countRecordsToFetch = 30;

        /// <summary>
        /// Defines the options used for retrieving the values of the source table.
        /// </summary>
        private const OrgDbGetValuesEnum _getValuesOptions = (OrgDbGetValuesEnum)324;

        /// <summary>
        /// Constructs a new instance of the TableExportController class.
        /// </summary>
        /// <param name="parentController">Parent export controller object.</param>
        /// <param name="orgDbInfo">Holds information about the ODB database.</param>
        /// <param name="tableInfo">Holds information about a table.</param>
        /// <param name="sourceTable">Reference to the source table of which the data shall be exported.</param>
        /// <param name="options">
        /// Options used for the export process.
        /// </param>
        public TableExportController(SqlExportController parentController, OrgDbInformation orgDbInfo,
            TableInformation tableInfo, Table sourceTable, ExportOptionsInternal options)
            : base(options)
        {
            Logger.Debug($@"Creating export controller for table '{tableInfo.Oid}'");
            
            OrgDbInfo = orgDbInfo;
            ParentController = parentController;
            SourceTable = sourceTable;
            TableInfo = tableInfo;
            TableObjectId = Guid.Parse(tableInfo.Oid);

            // Make sure a connection string is present
            if (!string.IsNullOrEmpty(parentController.ConnectionString))
            {
                // The provider keyword is removed from the parent's connection string; if the
                // parent has no connection string, the getter falls back to it.
                ConnectionString = RemoveFromConnectionString(parentController.ConnectionString, "provider");
            }
        }

        /// <summary>
        /// Occurs whenever the export status of the table changes.
        /// </summary>
        private event EventHandler<TableExportEventArgs> _tableExportStatus;

        /// <summary>
        /// Event handler for exposing an event to relevant event subscribers.
        /// </summary>
        /// <param name="tableObjectId">The source objects object id.</param>
        /// <param name="tablename">The source objects name.</param>
        /// <param name="expectedRecords">The count of records expected to be exported.</param>
        private void OnTableExportStarted(Guid tableObjectId, string tablename, int expectedRecords)
        {
            _tableExportStatus?.Invoke(this, new TableExportEventArgs(TableExportEventAction.ExportStarting,
                tableObjectId, tablename, expectedRecords, false));
        }

        /// <summary>
        /// Event handler for exposing an event to relevant event subscribers.
        /// </summary>
        /// <param name="tableObjectId">The source objects object id.</param>
        /// <param name="success">Indicates whether the export succeeded.</param>
        private void OnTableExportFinished(Guid tableObjectId, bool success)
        {
            _tableExportStatus?.Invoke(this,
                new TableExportEventArgs(TableExportEventAction.ExportFinished, tableObjectId, success));
        }

        /// <summary>
        /// Event handler for exposing an event to relevant event subscribers.
        /// </summary>
        /// <param name="tableObjectId">The source objects object id.</param>
        /// <param name="expectedRecords">The count of records expected to be exported.</param>
        /// <param name="currentRecords">The count of records imported into MS SQL until now.</param>
        private void OnTableExportProgress(Guid tableObjectId, int expectedRecords, int currentRecords)
        {
            _tableExportStatus?.Invoke(this,
                new TableExportEventArgs(TableExportEventAction.ExportProgress, tableObjectId, expectedRecords,
                    currentRecords));
        }

        /// <summary>
        /// Occurs whenever the export status of the table changes.
        /// </summary>
        public event EventHandler<TableExportEventArgs> TableExportStatus
        {
            add { _tableExportStatus += value; }
            remove { _tableExportStatus -= value; }
        }

        /// <summary>
        /// Connection string to use for the export. If null, the one of the parent controller is used.
        /// </summary>
        public string ConnectionString
        {
            get => _connectionString ?? ParentController.ConnectionString;
            set => _connectionString = value;
        }

        /// <summary>
        ///     Holds a list of field names in the order of an exported recordset's columns collection.
        /// </summary>
        public string[] FieldNamesByRecordsetPosition { get; private set; }
        
        /// <summary>
        /// Overrides <see cref="SqlControllerBase.Logger"/>.
        /// </summary>
        protected override ILog Logger => _logger;

        /// <summary>
        /// Contains information about the ODB database, a <see cref="SqlExportController"/> object is exporting data from.
        /// </summary>
        public OrgDbInformation OrgDbInfo { get; }

        /// <summary>
        /// The parent export controller the current table controller has been started from.
        /// </summary>
        public SqlExportController ParentController { get; }
        
        /// <summary>
        /// Holds the current record count when exporting table data.
        /// </summary>
        public int RecordCount { get; private set; }

        /// <summary>
        /// The source table from the ODB database the <see cref="SqlExportController"/> object is exporting.
        /// </summary>
        public Table SourceTable { get; }

        /// <summary>
        /// Holds the SQL-Database name data is imported from.
        /// </summary>
        public string SourceSqlDatabaseName { get; set; }

        /// <summary>
        /// The information about the source table the <see cref="SqlExportController"/> object is exporting.
        /// </summary>
        public TableInformation TableInfo { get; }

        /// <summary>
        /// Holds object id of the exported object structure.
        /// </summary>
        public Guid TableObjectId { get; }
        
        /// <summary>
        ///     Stores the oid of the next record which is to be exported.
        /// </summary>
        private string NextRecordOid { get; set; }

        /// <summary>
        ///     Indicates whether the end-of-file is reached during exporting of the presentations records.
        /// </summary>
        private bool IsEndOfFile { get; set; }
        
        /// <summary>
        /// Begins the export of records.
        /// </summary>
        public void ExportRecords(SqlExportController controller)
        {
            Logger.Debug($@"Exporting records for table '{TableInfo.Oid}'");

            // Skip if no need to import or export presentation records
            if (IsOptionNotSet(ExportOptionsInternal.RecordsFromOdb) && IsOptionNotSet(ExportOptionsInternal.RecordsFromSql))
            {
                _logger.Info($"Exportvorgang für Tabelle {TableInfo.DisplayName} wird übersprungen.");
                OnTableExportFinished(TableObjectId, true);
                return;
            }

            // When both sources are set, only the ODB export runs.
            if (IsOptionSet(ExportOptionsInternal.RecordsFromOdb))
            {
                ExportRecordsFromOdb(controller);
                return;
            }

            if (IsOptionSet(ExportOptionsInternal.RecordsFromSql))
            {
                ExportRecordsFromSql(controller);
            }
        }

        /// <summary>
        /// Exports records from ODB
        /// </summary>
        /// <param name="controller">The export controller holding the data connection.</param>
        public void ExportRecordsFromOdb(SqlExportController controller)
        {
            Logger.Debug($@"Exporting {TableInfo.ExpectedRecords} records from ODB for table '{TableInfo.Oid}'");

            OnTableExportStarted(TableObjectId, TableInfo.Name, TableInfo.ExpectedRecords);

            // An empty table returns without sending the finished event, unlike the other paths.
            if (SourceTable.RecCount == 0)
            {
                return;
            }
            
            try
            {
                OnUserMessage(
                    string.Format(Text_StartingExportOnTable, TableInfo.DisplayName),
                    UserMessageSeverity.Information);

                FieldNamesByRecordsetPosition = TableInfo.FieldsDictionary.Keys.ToArray();

                // Open data table for export
                controller.OpenDocumentTable();

                var recordset = new RecordsetClass();
                recordset.Open(TableInfo.Name, controller.DataConnection, CursorTypeEnum.adOpenStatic,
                    LockTypeEnum.adLockBatchOptimistic, (int)CommandTypeEnum.adCmdTable);

                var parser = SourceTable.Parent.Parent.Parser;
                var isFieldValid = FieldNames.Select(p => parser.CheckExpression(p, out _) == -1).ToList();
                var descriptors = FieldNames.Where((p, i) => isFieldValid[i])
                    .Select(s => parser.CreateRequest(s)).Cast<object>().ToList();
                FieldNamesByRecordsetPosition = FieldNamesByRecordsetPosition
                    .Where((k, i) => isFieldValid[i]).ToArray();

                // Calculate amount of records to fetch with each step
                int recordsToFetch = _countRecordsToFetch + 1;
                // A fetch returning fewer rows than this upper bound is taken as the end of the
                // table.
                int lastIndex = 15;
                var dataSize = 0;

                while (!IsEndOfFile)
                {
                    // The index is set again before each positioning step, so GoTop and FindOid
                    // always use the same ordering.
                    ActivateDefaultIndex(SourceTable);
                    
                    if (string.IsNullOrEmpty(NextRecordOid))
                    {
                        SourceTable.GoTop();
                    }
                    else
                    {
                        if (!SourceTable.FindOid(NextRecordOid))
                        {
                            _logger.Warn($@"FAILED finding the next record in table {TableInfo.Name} with key {NextRecordOid}");
                            break;
                        }
                    }

                    Array descriptorArray = descriptors.ToArray();
                    var values = SourceTable.GetValues(ref descriptorArray, recordsToFetch, _getValuesOptions, Type.Missing);
                    // The second dimension runs from -1 upwards, so the upper bound is one less
                    // than the number of rows returned.
                    var countRecords = values.GetUpperBound(1);
                    if (countRecords < lastIndex)
                    {
                        // End of file has been reached
                        IsEndOfFile = true;
                        // At the end of the table all rows are copied, so the count goes up by
                        // one. Otherwise the last row is not copied, and its oid in slot -2
                        // becomes the start of the next fetch.
                        NextRecordOid = Guid.Empty.ToString();
                        countRecords++;
                    }
                    else
                    {
                        NextRecordOid = values.GetValue(-2, countRecords).ToString();
                    }

                    // Copy field values of retrieved records
                    CopyFields(controller, values, countRecords, recordset, ref dataSize);

                    // Batches are written once about 1 MiB of estimated data has been collected;
                    // document rows are written together with the table rows.
                    if (dataSize >= 1048576)
                    {
                        recordset.UpdateBatch(AffectEnum.adAffectAll);
                        controller.DocumentController.Recordset?.UpdateBatch(AffectEnum.adAffectAll);
                        OnUserMessage($"{TableInfo.DisplayName}: {RecordCount}/{TableInfo.ExpectedRecords}", UserMessageSeverity.Information);
                        dataSize = 0;
                    }
                }

                // Update any remaining data
                recordset.UpdateBatch(AffectEnum.adAffectAll);
                recordset.Close();
                recordset.ReleaseIfComObject();

                // Close data destination
                controller.CloseDocumentTable();

                // Indicate progress
                OnTableExportProgress(TableObjectId, TableInfo.ExpectedRecords, RecordCount);

                // Output the count of exported records
                OnUserMessage($@"{TableInfo.DisplayName}: {RecordCount} Datensätze exportiert.", UserMessageSeverity.Information);
                _logger.Info($@"{TableInfo.DisplayName}: {RecordCount} Datensätze exportiert.");

                _logger.Info($"Änderungen in der SQL-Datenbank werden festgeschrieben.");

                OnTableExportFinished(TableObjectId, true);
            }
            catch (Exception ex)
            {
                OnUserMessage($@"FAILED exporting table {TableInfo.DisplayName} from ODB", UserMessageSeverity.Error);
                _logger.Error(ex, $@"FAILED exporting table {TableInfo.DisplayName} from ODB"); 
                OnTableExportFinished(TableObjectId, false);

                throw;
            }
        }
        
        /// <summary>
        ///     Imports source tables data from a Microsoft SQL Database using an export table.
        /// </summary>
        private void ExportRecordsFromSql(SqlExportController controller)
        {
            // The import runs only when the import table is known to exist; a null or false flag
            // skips it without any event.
            if (TableInfo.ImportTableExists != true)
            {
                return;
            }

            OnUserMessage($"Tabellendaten werden aus Tabelle {TableInfo.SourceTableName} importiert.", UserMessageSeverity.Information);

            try
            {
                // IDENTITY_INSERT is turned on so identity values from the source are kept; the
                // finally block turns it off again even when the insert fails.
                var cmd = "SET IDENTITY_INSERT " + B(TableInfo.Name) + " ON" + Environment.NewLine +
                          "INSERT INTO " + B(TableInfo.Name) + Environment.NewLine +
                          " (" + TableInfo.DestFieldNames + ")" + Environment.NewLine +
                          " SELECT " + TableInfo.SourceFieldNames + " FROM " + B(SourceSqlDatabaseName) + ".." + B(TableInfo.SourceTableName);

                controller.ExecuteCommand(cmd);
                OnUserMessage($"Abschluss des Imports der Tabellendaten aus {TableInfo.SourceTableName}.",
                    UserMessageSeverity.Information);

                OnTableExportFinished(TableObjectId, true);
            }
            catch (Exception ex)
            {
                OnUserMessage(
                    "FAILED importing records from table " + TableInfo.SourceTableName + Environment.NewLine + ex.Message,
                    UserMessageSeverity.Error);

                OnTableExportFinished(TableObjectId, false);

                throw;
            }
            finally
            {
                controller.ExecuteCommand("SET IDENTITY_INSERT " + B(TableInfo.Name) + " OFF");
            }
        }

        /// <summary>
        /// Activate the default index for the next retrieval of records.
        /// </summary>
        private static void ActivateDefaultIndex(Table table)
        {
            // The "ID" index is used when present, otherwise the first index; a table with no
            // index keeps the index it has now.
            if (table.Indexes.IsItem("ID"))
            {
                table.Indexes.SetActiveIndex("ID");

                return;
            }
            
            if (table.Indexes.Count > 0)
            {
                table.Indexes.SetActiveIndex(table.Indexes[0]);
            }
        }

        /// <summary>
        ///     Adjusts the data type specific properties for writing compatibility with recordset.
        /// </summary>
        /// <param name="controller">The export controller for document recordsets compatiblity.</param>
        /// <param name="value">Data of the field</param>
        /// <param name="dataSize">returns the approximal size of data for GB estimation.</param>
        private static void AdjustValue(SqlExportController controller, ref object value, ref int dataSize)
        {
            switch (value)
            {
                case string _: AdjustValueString(ref value, ref dataSize); return;
                case DateTime _: AdjustValueDate(ref value, ref dataSize); return;
                // Values of any type not listed here go to the document handler, which turns
                // everything that is not a Document into NULL.
                case bool _: case int _: AdjustValueDefault(ref dataSize); return;
                case double _: AdjustValueDouble(ref dataSize); return;
                default: AdjustValueDocument(controller, ref value, ref dataSize); return;
            }
        }
        
        /// <summary>
        ///     Adjusts string data.
        /// </summary>
        /// <param name="value">Data of the field.</param>
        /// <param name="dataSize">returns the approximal size of data in bytes for GB estimation.</param>
        private static void AdjustValueString(ref object value, ref int dataSize)
        {
            var text = value.ToString();
            if (text.Length == 1 && text[0] == '?') { value = "?"; } // Catch Pattern Check failure

            dataSize += ((string)value).Length;
        }

        /// <summary>
        ///     Adjusts date data.
        /// </summary>
        /// <param name="value">Data of the field</param>
        /// <param name="dataSize">Returns the approximal size of data in bytes for GB estimation.</param>
        private static void AdjustValueDate(ref object value, ref int dataSize)
        {
            var year = Convert.ToDateTime(value).Year;
            // Dates outside the range supported by MS SQL are exported as NULL
            if (year < 1753 || year > 9999)
            {
                value = DBNull.Value;
            }

            dataSize += 8 /* byte, sizeof(long) */;
        }
        
        /// <summary>
        ///     Adjusts document data. This means, check whether the document could be a valid one, store it to the external
        ///     document table, replace the orginial value by a DocumentID.
        /// </summary>
        /// <param name="controller">Controller with the data transaction conection</param>
        /// <param name="value">Data of the field</param>
        /// <param name="dataSize">Returns the approximal size of data in bytes for GB estimation.</param>
        private static void AdjustValueDocument(SqlExportController controller, ref object value, ref int dataSize)
        {
            if (!(value is Document))
            {
                value = DBNull.Value;
                return;
            }

            var document = (Document) value;

            // Get indiviual ID
            var docid = Guid.NewGuid().ToStringWithBraces();

            // Create datarecord
            var tableRecordset = controller.DocumentController.Recordset;
            if (tableRecordset == null)
            {
                throw new InvalidOperationException("Document Recordset must be initialized before using it!");
            }
            tableRecordset.AddNew();
            tableRecordset.Fields["DocOid"].Value = docid;

            var headerExists = false;
            // The DocHeader column is searched for first, so document tables without it can still
            // be written.
            var enumerator = tableRecordset.Fields.GetEnumerator();
            while (enumerator.MoveNext())
            {
                var field = (ADODB.Field)enumerator.Current;
                if (field != null && field.Name.Equals("DocHeader", StringComparison.OrdinalIgnoreCase))
                {
                    headerExists = true;
                    break;
                }
            }

            // Import header data
            try
            {

                if (headerExists)
                {
                    tableRecordset.Fields["DocHeader"].Value = document.ReadHeader();
                }
            }
            // Handle migration scenario, where the document table does not contain the doc-header field yet...
            catch (Exception)
            {
                _logger.Warn("Field DocHeader does not exist in the document table Recordset");
            }

            if (document.Type == OrgDbDocTypesEnum.DocTypeLink)
            {
                tableRecordset.Fields["DocLink"].Value = document.LinkName;
                dataSize += 512;
            }
            else
            {
                var field = tableRecordset.Fields["DocData"];

                var size = document.Size;
                // Size of document content must be limited by the API!!!
                for (var pos = 0; pos <= size - 1; pos += 65536)
                {
                    // Limiit the size of a document read operation.
                    int partSize = 65536;
                    if (pos + partSize > size)
                    {
                        partSize = size - pos;
                    }

                    field.AppendChunk(document.ReadData(pos, partSize));
                }

                dataSize += size;
            }

            // Each document row is saved right away; the table recordset itself is written only in
            // batches.
            tableRecordset.Update();

            value = docid;
        }
        
        /// <summary>
        ///     Adjusts double data.
        /// </summary>
        /// <param name="dataSize">Returns the approximal size of data in bytes for GB estimation.</param>
        private static void AdjustValueDouble(ref int dataSize)
        {
            dataSize += 8 /* byte, sizeof(long) */;
        }
        
        /// <summary>
        ///     Adjusts data which lengths is known.
        /// </summary>
        /// <param name="dataSize">Returns the approximal size of data in bytes for GB estimation.</param>
        private static void AdjustValueDefault(ref int dataSize)
        {
            dataSize += 4 /* byte, sizeof(int) */;
        }
        
        /// <summary>
        ///     Copies the retrieved field values into the destination recordset.
        /// </summary>
        /// <param name="controller">
        ///     The data controller of Exporter is used to export NULL values from the object structure to
        ///     destination instead from Document structures
        /// </param>
        /// <param name="values">The retrieved field values by field and record.</param>
        /// <param name="count">The count of records to copy.</param>
        /// <param name="recordset">The destination recordset.</param>
        /// <param name="dataSize">Returns the approximal size of data in bytes for GB estimation.</param>
        private void CopyFields(SqlExportController controller, Array values, int count, Recordset recordset,
            ref int dataSize)
        {
            // values is of type GetValues()= FieldsCount x RecordsCount[-1..RecordsCount-1]
            for (var currentRecord = 0; currentRecord < count; currentRecord++)
            {
                recordset.AddNew();
                // Slot -2 of the second dimension holds the record oid, which is written to the
                // __Org_RecordOID column.
                recordset.Fields["__Org_RecordOID"].Value = values.GetValue(-2, currentRecord);

                // Get current field values
                for (var i = 0; i <= values.GetUpperBound(0); i++)
                {
                    // Retrieves the value
                    var value = values.GetValue(i, currentRecord);

                    if (value == null)
                    {
                        continue;
                    }

                    AdjustValue(controller, ref value, ref dataSize);
                    recordset.Fields[FieldNamesByRecordsetPosition[i]].Value = value;
                }

                RecordCount++;

                // Update the progress periodically
                if (RecordCount % 10 == 0)
                {
                    OnTableExportProgress(TableObjectId, TableInfo.ExpectedRecords, RecordCount);
                }
            }
        }

        /// <summary>
        /// Processes and returns a list of relevant presentation field names for export.
        /// </summary>
        private IEnumerable<string> FieldNames
        {
            // The list is built once and kept, so later changes to FieldsDictionary are not seen
            // by it.
            get { return _descriptors ?? (_descriptors = TableInfo.FieldsDictionary.Select(s => TableInfo.Name + "->" + s.Key).ToList()); }
        }
    }
}
