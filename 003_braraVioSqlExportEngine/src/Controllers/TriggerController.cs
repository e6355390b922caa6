/*
 * Builds T-SQL trigger text for an exported table and stores it on a TableInformation instead of
 * running it. CreateIndexTriggerCommands and the new-record permission method append statement
 * blocks to RedundantTriggerCommands, which CreateRedundantTriggers then wraps in one AFTER
 * INSERT, UPDATE trigger, so they must run first for their blocks to be included. The cascade
 * method builds a separate AFTER UPDATE trigger per table, either in a flat form that reaches
 * every indirect detail table or in a nested form that updates direct details only. Each trigger
 * goes through CreateTrigger, which records it in NewTriggersDictionary and, for an in-place
 * export, compares it with the existing one.
 */
using System;
using System.Collections.Generic;
using log4net;
using braraVio.Core.Interop.Extensions;
using braraVio.Interop.DbServer;
using braraVio.SqlExport.Engine.ComponentModel;
using braraVio.SqlExport.Engine.Model;
using Table = braraVio.Interop.DbServer.Table;
using Type = System.Type;
using braraVio.Common.Diagnostics;

namespace braraVio.SqlExport.Engine.Controllers
{
	public class TriggerController : ControllerBase
	{
        private static readonly ILog _logger = typeof(TriggerController).Logger();

        /// <summary>
        /// Used by ControllerBase
        /// </summary>
        protected override ILog Logger => _logger;
		/// <summary>
		/// In this class it only supplies the replication clause text (NotForReplicationString)
		/// that follows the redundant trigger's events.
		/// </summary>
		public SqlExportController SqlController { get; }

		public TriggerController(SqlExportController sqlController, ExportOptionsInternal options) : base(options)
		{
			SqlController = sqlController;
		}

		/// <summary>
		/// Quotes a table or field name via SqlControllerBase.B before it is put into SQL text.
		/// </summary>
		private static string B(string value)
		{
			return SqlControllerBase.B(value);
		}

		/// <summary>
		/// Adds the trigger to the collection of triggers
		/// </summary>
		/// <returns>Flag whether this trigger differs from the existing one</returns>
		bool CreateTrigger(TableInformation tableInfo, string strTriggerName, string triggerDefinitionBase)
		{
			// Callers pass text of the form 'name ON table …'. Prefixing ' TRIGGER ' and then
			// 'CREATE' yields the full CREATE TRIGGER statement, which is both compared and
			// stored.
			triggerDefinitionBase = " TRIGGER " + triggerDefinitionBase;
			string triggerDefinition = "CREATE" + triggerDefinitionBase;
			// Stays true unless all three conditions below hold. Both sides go through
			// NormalizeSqlQuery, so only differences that survive normalization count as a change.
			var retval = true;
			// Unchanged, when exporting in place and the existing trigger has the same definition.
			if (IsOptionSet(ExportOptionsInternal.ExportInplace)
				 && tableInfo.TriggersDictionary.ContainsKey(strTriggerName)
				 && (SqlExportControllerBase.NormalizeSqlQuery(triggerDefinition)
					 == SqlExportControllerBase.NormalizeSqlQuery(tableInfo.TriggersDictionary[strTriggerName])))
			{
				retval = false;
			}
			// The definition is recorded even when it is unchanged, so the return value only
			// affects what callers do next.
			tableInfo.NewTriggersDictionary.Add(strTriggerName, triggerDefinition);
			return retval;
		}


		/// <summary>
		/// Collects the trigger commands for auto-count indexes and redundant index fields
		/// </summary>
		public void CreateIndexTriggerCommands(TableInformation tableInfo, Table targetTable)
		{
			// The table name is quoted once and reused. autoCommands is the 'UPDATE table' header
			// shared by each redundant-field statement.
			var tablename = B(targetTable.Name);
			var autoCommands = "UPDATE " + tablename;
			var lastAutoCommands = "";
			var triggerCommands = "";
			var redundantUpdateCommands = "";
			var redundantUpdateConditions = "";
			// first and first1 make each DECLARE line appear only once in the trigger body, since
			// T-SQL rejects declaring the same variable twice in one batch. The SET lines repeat
			// for each index.
			var first = false;
			var first1 = false;
			// An index is handled either as auto-count or as redundant field, never both. An
			// auto-count index listed in RedundantFieldIndexesDictionary takes the auto-count
			// branch but numbers its index field instead of the first used field.
			foreach (Index targetTableIndex in targetTable.Indexes)
			{
				var parserRequest = targetTableIndex.ParserRequest;
				if (targetTableIndex.AutoCount)
				{
					OnUserMessage(
						string.Format(Properties.Resources.Text_DefiningAutoCountTrigger,
							OrgDbController.GetDisplayName(targetTableIndex), OrgDbController.GetDisplayName(targetTable)));
					var autoCountField = ((Field[])parserRequest.UsedFields)[0].Name;
					if (tableInfo.RedundantFieldIndexesDictionary.ContainsKey(targetTableIndex.Name))
					{
						autoCountField = OrgDbController.GetIndexFieldName(targetTableIndex);
					}
					var strAutoCountFieldName = B(autoCountField);
					var needReplicaId = false;
					var autoCountValue = "";
					// Only the long and string key types set autoCountValue.
					switch (targetTableIndex.KeyValType)
					{
						case OrgDbValTypesEnum.OrgOdbValLong:
							// Excludes the row being numbered, so its own value does not count.
							// With existing values 1..7 the new row gets 8. MAX over no rows is
							// NULL and counts as 0, so the first row of an empty table gets 1.
							autoCountValue = "ISNULL((SELECT MAX(" + strAutoCountFieldName + ") FROM " + tablename + " WHERE " + B(Definitions.RECORDNO_FIELD_NAME) + " <> @RecordNo), 0) + 1";
							break;
						case OrgDbValTypesEnum.OrgOdbValString:
							// For string keys, the current maximum is taken only over values that
							// begin with the replica id followed by a digit, excluding the row
							// itself. For example, with @ReplicaId 'AB' the pattern 'AB[0-9]%'
							// matches 'AB1' and 'AB07' but not 'ABX1'. That maximum, the replica
							// id and the index's string length are passed to
							// dbo.__Org_NextAutoCountValue.
							autoCountValue = string.Concat(new object[]
							{ 
								"dbo.__Org_NextAutoCountValue((SELECT MAX(",
								strAutoCountFieldName,
								") FROM ",
								tablename,
								" WHERE ",
								strAutoCountFieldName,
								" ",
								string.Format("LIKE @ReplicaId + '[0-9]%' AND {0} <> @RecordNo), @ReplicaId, {1})",
									B(Definitions.RECORDNO_FIELD_NAME), targetTableIndex.StringLength)
							});
							needReplicaId = true;
							break;
					}
					var theCommand = "";
					if (needReplicaId && !first1)
					{
						theCommand += "DECLARE @ReplicaId nvarchar(3)" + Environment.NewLine;
						first1 = true;
					}
					if (needReplicaId)
					{
						// The replica id is read from the Name/Value table once per string
						// auto-count index; only its DECLARE is shared.
						theCommand = theCommand + "SET @ReplicaId = (SELECT " + B(Definitions.DBPROPS_VALUE_FIELD_NAME) + " FROM " + Definitions.DBPROPS_TABLE_NAME + " WHERE " + B(Definitions.DBPROPS_NAME_FIELD_NAME) + " = 'ReplicaID')" + Environment.NewLine;
					}
					if (!first)
					{
						theCommand = theCommand + "DECLARE @RecordNo int" + Environment.NewLine + "DECLARE @C CURSOR" + Environment.NewLine;
						first = true;
					}
					// The cursor lists rows in inserted whose record number is not also in
					// deleted, so an UPDATE leaves existing rows alone and only new rows are
					// numbered. Rows are numbered one at a time in record-number order, and each
					// MAX sees the value given to the previous row. For example, inserting records
					// 10 and 11 into a long auto-count table whose highest value is 7 gives 10 the
					// value 8 and 11 the value 9. Closing and deallocating @C lets the next index
					// reuse it.
					theCommand = string.Concat(new object[]
					{ 
						theCommand, "SET @C = CURSOR FORWARD_ONLY FOR ", Environment.NewLine,
						"  SELECT ", B(Definitions.RECORDNO_FIELD_NAME), Environment.NewLine,
						"  FROM inserted", Environment.NewLine,
						"  WHERE ", B(Definitions.RECORDNO_FIELD_NAME), " NOT IN (SELECT ", B(Definitions.RECORDNO_FIELD_NAME), " FROM deleted)", Environment.NewLine,
						"  ORDER BY ", B(Definitions.RECORDNO_FIELD_NAME), Environment.NewLine,
						"FOR READ ONLY", Environment.NewLine,
						"OPEN @C", Environment.NewLine,
						"FETCH FROM @C INTO @RecordNo", Environment.NewLine,
						"WHILE @@FETCH_STATUS = 0", Environment.NewLine,
						"BEGIN", Environment.NewLine,
						"\tUPDATE ", tablename, Environment.NewLine,
						"\tSET ", strAutoCountFieldName, " = ", autoCountValue, Environment.NewLine,
						"\tWHERE ", B(Definitions.RECORDNO_FIELD_NAME), " = @RecordNo", Environment.NewLine,
						"\tFETCH FROM @C INTO @RecordNo", Environment.NewLine,
						"END", Environment.NewLine,
						"CLOSE @C", Environment.NewLine,
						"DEALLOCATE @C", Environment.NewLine
					});
					triggerCommands = string.Concat(triggerCommands, theCommand, "\r\n");
				}
				else if (tableInfo.RedundantFieldIndexesDictionary.ContainsKey(targetTableIndex.Name))
				{
					OnUserMessage(
						string.Format(Properties.Resources.Text_DefiningTrigger, OrgDbController.GetDisplayName(targetTableIndex),
							OrgDbController.GetDisplayName(targetTable)));
					var indexFieldName = OrgDbController.GetIndexFieldName(targetTableIndex);
					var updateColumns = OrgDbController.GetUpdateColumnsForParserRequest(parserRequest);
					var sqlExpression =
						parserRequest.get_SqlExpression(OrgDbSqlExpressionEnum.OrgDbSqlExpressionEnumSource);
					if (targetTableIndex.KeyValType == OrgDbValTypesEnum.OrgOdbValString)
					{
						// Clipped string with correct width for underlying text field
						sqlExpression = string.Format("SUBSTRING({0}, 1, {1})", sqlExpression, targetTableIndex.StringLength);
					}
					// The returned assignment goes after SET here. The assignment and its
					// condition are also collected into the table's RedundantUpdateCommands and
					// RedundantUpdateConditions.
					SqlExportControllerBase.GetRedundantFieldUpdateCommandAndCondition(indexFieldName, sqlExpression,
						out var updateCommand, out var updateCondition);
					var text = updateColumns + Environment.NewLine
						+ autoCommands + Environment.NewLine
						+ "SET " + updateCommand + Environment.NewLine
						+ "WHERE " + tablename + "." + B(Definitions.RECORDNO_FIELD_NAME)
						+ " IN (SELECT inserted." + B(Definitions.RECORDNO_FIELD_NAME) + " FROM inserted)" + Environment.NewLine;
					lastAutoCommands = lastAutoCommands + text + Environment.NewLine;
					SqlExportControllerBase.AppendUpdateCommandAndCondition(ref redundantUpdateCommands, updateCommand, ref redundantUpdateConditions, updateCondition);
				}
			}
			// Auto-count blocks are placed before the redundant-field statements, so inside the
			// trigger those statements run after the numbering.
			tableInfo.RedundantTriggerCommands = tableInfo.RedundantTriggerCommands + triggerCommands + lastAutoCommands;
			// The update commands and conditions are extended only when a redundant-field index
			// was found.
			if (redundantUpdateCommands.Length > 0)
			{
				tableInfo.RedundantUpdateCommands += redundantUpdateCommands;
				tableInfo.RedundantUpdateConditions += redundantUpdateConditions;
			}
		}

		public void CreateRedundantTriggers(TableInformation tableInfo, Table targetTable)
		{
			// When no commands were collected, no redundant trigger is created.
			if (tableInfo.RedundantTriggerCommands.Length == 0)
			{
				return;
			}
			var triggerOptions = "INSERT, UPDATE " + SqlController.NotForReplicationString();
			// For example, table Orders gives the trigger name __OrgT_Orders_Redundant.
			var autoRedundantTriggerName = Definitions.BRARAVIO_TRIGGER_PREFIX + targetTable.Name + Definitions.REDUNDANT_SUFFIX;
			var triggerDefinitionBase = autoRedundantTriggerName + " ON " + B(targetTable.Name) + Environment.NewLine
			                        + "AFTER " + triggerOptions + Environment.NewLine + "AS " + Environment.NewLine + "SET NOCOUNT ON" + Environment.NewLine
			                        + tableInfo.RedundantTriggerCommands;
			// CreateTrigger returns false only for an in-place export whose existing trigger
			// matches after normalization. In that case the collected update commands and
			// conditions are cleared unless ForceReindex, ForceNoReuse or the table's
			// ForceRebuildIndexes asks for a rebuild.
			if (!CreateTrigger(tableInfo, autoRedundantTriggerName, triggerDefinitionBase))
			{
				// We may not rebuild the redundant fields, when the index to be updated was not recreated.
				if (!IsOptionSet(ExportOptionsInternal.ForceReindex)
					 && !IsOptionSet(ExportOptionsInternal.ForceNoReuse)
					 && !tableInfo.ForceRebuildIndexes)
				{
					OnUserMessage(string.Format(Properties.Resources.Text_IndexesNotBeingRebuilt,
						OrgDbController.GetDisplayName(targetTable)));
					// Suppress redundant update commands
					tableInfo.RedundantUpdateCommands = string.Empty;
					tableInfo.RedundantUpdateConditions = string.Empty;
				}
			}
		}

        public void CreateRecordPermissionCascadingTriggers(OrgDbController sourceOrgDbController,
                                                            TableInformation tableInfo, Table targetTable,
                                                            PermissionTypes permissionType)
        {
            // No record-permission triggers are built when the source database lacks the
            // record-permissions feature.
            if (!sourceOrgDbController.HasRecordPermissionsFeature)
            {
                return;
            }
            // NestedReadPermissionTriggers picks the nested form; otherwise the flat form is used.
            // An empty result means there is nothing to cascade, so no trigger is made.
            var recordPermissionCascadingTriggerCommands = IsOptionSet(ExportOptionsInternal.NestedReadPermissionTriggers) 
                ? GetRecordPermissionCascadingTriggerNested(sourceOrgDbController, targetTable, permissionType) 
                : GetRecordPermissionCascadingTriggerFlat(sourceOrgDbController, targetTable, permissionType);
            if (recordPermissionCascadingTriggerCommands.Length == 0)
            {
                return;
            }
            OnUserMessage("Erzeuge Trigger für Datensatzberechtigungen in untergeordneten Tabellen für Tabelle " + tableInfo.Name);
            // The name is the trigger prefix, then the permission-type base, the table name and
            // _Cascade. The trigger fires only after UPDATE, and the flag returned by
            // CreateTrigger is not used here.
            var triggerName = Definitions.BRARAVIO_TRIGGER_PREFIX + ExportControllerBase.GetRecordPermissionsBase(permissionType) + tableInfo.Name + Definitions.CASCADE_SUFFIX;
            var triggerDefinitionBase = triggerName + Environment.NewLine + " ON " + B(tableInfo.Name) + Environment.NewLine
                                        + "AFTER UPDATE" + Environment.NewLine + "AS" + Environment.NewLine + "SET NOCOUNT ON" + Environment.NewLine
                                        + recordPermissionCascadingTriggerCommands;
            CreateTrigger(tableInfo, triggerName, triggerDefinitionBase);
        }

        private string GetRecordPermissionCascadingTriggerFlat(OrgDbController orgDbController, Table targetTable, PermissionTypes permissionType)
        {
            // Only a table with a record-permission property for this type has its own permission
            // column to cascade; any other table yields empty text.
            var targetTablePermissionProperty = ExportControllerBase.GetTableRecordPermPrq(targetTable, permissionType);
            if (targetTablePermissionProperty == null)
            {
                return string.Empty;
            }
            string fieldName = ExportControllerBase.GetRecordPermFieldBase(permissionType) + targetTable.Name;
            string updateCommand = GetRecordPermissionCascadingTriggerFlatCommands(orgDbController, targetTable,
                                                                                   permissionType, targetTable);
            if (updateCommand.Length == 0)
            {
                return string.Empty;
            }
            // IF UPDATE(column) is true whenever the statement's SET list names the column, even
            // if no value changed. The cascade therefore runs only for statements that touch this
            // table's own permission column.
            return "IF UPDATE(" + B(fieldName) + ") " + Environment.NewLine
                   + " BEGIN " + Environment.NewLine
                   + updateCommand + Environment.NewLine
                   + " END " + Environment.NewLine;
        }

        private string GetRecordPermissionCascadingTriggerFlatCommands
            (OrgDbController orgDbController, Table permissionTable, PermissionTypes permissionType, Table targetTable)
        {
            // permissionTable names the copied column (the base plus its name), while targetTable
            // is where the joins start. The flat form passes the same table for both; the
            // new-record method passes a master table.
            if (targetTable.DetailRelations.Count == 0)
            {
                return string.Empty;
            }
            var debugLog = "";
            if (IsOptionSet(ExportOptionsInternal.DebugReadPermissionTriggers))
            {
                // With DebugReadPermissionTriggers, each copied value gets a space and the current
                // time in CONVERT style 13 appended.
                debugLog = " + ' ' + CONVERT(nvarchar, GETDATE(), 13)";
            }
            string fieldName = ExportControllerBase.GetRecordPermFieldBase(permissionType) + permissionTable.Name;
            IDictionary<Table, Relation> recordPermissionRelations = new Dictionary<Table, Relation>();
            Relation[] detailRelations = null;
            // recordPermissionRelations is looked up below by a relation's master table and must
            // return the relation one level higher.
            orgDbController.GetIndirectDetailRelations(targetTable, ref detailRelations, recordPermissionRelations);
            string updateCommand = "";
            foreach (Relation detailRelation in detailRelations)
            {
                var cascadingUpdateCommand = "UPDATE " + B(detailRelation.DetailTable.Name) + Environment.NewLine
                                             + "SET " + B(fieldName) + " = " + B(targetTable.Name) + "." + B(fieldName) + debugLog + Environment.NewLine
                                             + "FROM " + B(detailRelation.DetailTable.Name) + Environment.NewLine;

                var joinString = "";
                Relation joinRelation = detailRelation;
                // Walks up from the detail relation, adding one INNER JOIN per level until the
                // relation's master is targetTable, then joins inserted on the target's record
                // number. For example, for grandchild C under child B under target A, it joins
                // C–B, then B–A, then inserted, so every C row under an updated A row receives A's
                // value. A master missing from the map makes the indexer throw
                // KeyNotFoundException.
                while (true)
                {
                    joinString = joinString + "INNER " + SqlExportControllerBase.GetJoinExpression(joinRelation) + Environment.NewLine;
                    if (joinRelation.MasterTable == targetTable)
                    {
                        break;
                    }
                    joinRelation = recordPermissionRelations[joinRelation.MasterTable];
                }
                joinString = joinString + "INNER JOIN inserted ON inserted." + B(Definitions.RECORDNO_FIELD_NAME) + " = " + B(targetTable.Name) + ".__Org_RecordNo\r\n";
                cascadingUpdateCommand = cascadingUpdateCommand + joinString;
                updateCommand = updateCommand + cascadingUpdateCommand + Environment.NewLine;
            }
            return updateCommand;
        }



        /// <summary>
        /// Nested form: for each table from GetIndirectMasterTables that carries a
        /// record-permission property, one IF UPDATE block copies that column from inserted into
        /// the direct detail tables only. The same kind of trigger on a detail table can then pass
        /// the column one level further.
        /// </summary>
        private string GetRecordPermissionCascadingTriggerNested
            (OrgDbController orgDbController, Table targetTable, PermissionTypes permissionType)
        {
            var debugLog = "";
            if (IsOptionSet(ExportOptionsInternal.DebugReadPermissionTriggers))
            {
                debugLog = " + ' ' + CONVERT(nvarchar, GETDATE(), 13)";
            }
            Table[] masterTables = null;
            orgDbController.GetIndirectMasterTables(targetTable, ref masterTables);
            var updateCommand = "";
            foreach (Table masterTable in masterTables)
            {
                // Without detail relations, no block is produced for any master.
                if (ExportControllerBase.GetTableRecordPermPrq(masterTable, permissionType) != null
                    && (targetTable.DetailRelations.Count > 0))
                {
                    var fieldName = ExportControllerBase.GetRecordPermFieldBase(permissionType) + masterTable.Name;
                    var updateFieldExpression = "IF UPDATE(" + B(fieldName) + ")";
                    var cascadingUpdateCommand = "";
                    foreach (Relation detailRelation in targetTable.DetailRelations)
                    {
                        string detailUpdateCommand = "UPDATE " + B(detailRelation.DetailTable.Name) + Environment.NewLine
                                      + "SET " + B(fieldName) + " = inserted." + B(fieldName) + debugLog + Environment.NewLine
                                      + "FROM " + B(detailRelation.DetailTable.Name) + Environment.NewLine
                                      + "INNER " + SqlExportControllerBase.GetJoinExpression(detailRelation, "inserted") + Environment.NewLine;
                        cascadingUpdateCommand = cascadingUpdateCommand + detailUpdateCommand;
                    }
                    updateCommand = updateCommand + updateFieldExpression + Environment.NewLine 
                                                  + "BEGIN" + Environment.NewLine
                                                  + cascadingUpdateCommand + "END" + Environment.NewLine;
                }
            }
            return updateCommand;
        }

        /// <summary>
        /// Builds two things for a table. One is a trigger block for new rows, appended to
        /// RedundantTriggerCommands, so this must run before CreateRedundantTriggers. The other is
        /// a one-off UPDATE over all rows, appended to CascadingUpdateCommands.
        /// </summary>
        public void CreateRecordPermissionNewRecordTriggerCommandsAndCascadingUpdateCommand
            (OrgDbController orgDbController, TableInformation tableInfo, Table targetTable, PermissionTypes permissionType)
        {
            if (!orgDbController.HasRecordPermissionsFeature)
            {
                return;
            }
            var universalCascadingUpdateStatementHeader = "UPDATE " + B(tableInfo.Name) + Environment.NewLine;
            var ruInitialization = "";
            var rpInitialization = "";
            var whereCondition = "";
            var initializeTriggerCommand = "";
            // Each master relation is handled on its own. ruInitialization, rpInitialization and
            // whereCondition gather across all relations for the one-off UPDATE, while syncUpdate,
            // triggerSyncUpdate and cascadingTriggerCommands start empty for each relation's
            // trigger block.
            foreach (Relation masterRelation in targetTable.MasterRelations)
            {
                Table[] masterTables = null;
                orgDbController.GetIndirectMasterTables(masterRelation.MasterTable, ref masterTables);
                var coExec = false;

                string syncUpdate = "";
                string triggerSyncUpdate = "";
                string cascadingTriggerCommands = "";
                foreach (Table recordLevelPermissionMasterTable in masterTables)
                {
                    if (ExportControllerBase.GetTableRecordPermPrq(recordLevelPermissionMasterTable, permissionType) != null)
                    {
                        // coExec makes the join to the direct master appear once per relation,
                        // however many of its masters carry permissions. LEFT OUTER keeps rows
                        // that have no matching master row.
                        if (!coExec)
                        {
                            var text = "LEFT OUTER ";
                            rpInitialization += text + SqlExportControllerBase.GetJoinExpression(masterRelation) + "\r\n";
                            triggerSyncUpdate += text + SqlExportControllerBase.GetJoinExpression(masterRelation) + "\r\n";
                            coExec = true;
                        }
                        var childFieldName = ExportControllerBase.GetRecordPermFieldBase(permissionType) + recordLevelPermissionMasterTable.Name;
                        // The value comes from the direct master row's column of the same name
                        // (the base plus the name of the permission-bearing table), so the direct
                        // master must carry that column too.
                        var masterFieldName = B(masterRelation.MasterTable.Name) + "." + childFieldName;
                        SqlExportControllerBase.GetRedundantFieldUpdateCommandAndCondition(childFieldName, masterFieldName, out var updateCommand, out var updateCondition, B(targetTable.Name));
                        SqlExportControllerBase.AppendUpdateCommandAndCondition(ref ruInitialization, updateCommand, ref whereCondition, updateCondition);
                        SqlExportControllerBase.AppendUpdateCommand(ref syncUpdate, updateCommand);
                        // In flat mode, the block also copies each such column from this table's
                        // new rows on to its direct and indirect detail rows, since a flat cascade
                        // trigger reacts only to a table's own column.
                        if (IsOptionNotSet(ExportOptionsInternal.NestedReadPermissionTriggers))
                        {
                            cascadingTriggerCommands = cascadingTriggerCommands 
                                + Environment.NewLine
                                + GetRecordPermissionCascadingTriggerFlatCommands(orgDbController,
                                       recordLevelPermissionMasterTable, permissionType, targetTable);
                        }
                    }
                }
                // A relation contributes a trigger block only if some master above it carries
                // permissions. The block holds the guard text from the relation's detail index,
                // BEGIN, an UPDATE of this table from inserted joined back to it by record number
                // and to the master, any flat cascade, and END.
                if (coExec)
                {
                    var index = braraVio.Core.Interop.Extensions.IndexExtensions.ParserRequest(masterRelation.DetailIndex);
                    var updateColumns = OrgDbController.GetUpdateColumnsForParserRequest(index);
                    initializeTriggerCommand = initializeTriggerCommand + updateColumns + "\r\nBEGIN\r\n\r\n"
                                               + universalCascadingUpdateStatementHeader 
                                               + syncUpdate 
                                               + "\r\nFROM inserted\r\nLEFT OUTER JOIN "
                                               + B(targetTable.Name) + " ON " 
                                               + B(targetTable.Name) + ".__Org_RecordNo = inserted.__Org_RecordNo\r\n"
                                               + triggerSyncUpdate;
                    initializeTriggerCommand += cascadingTriggerCommands;
                    initializeTriggerCommand += "END\r\n";
                }
            }
            // If no relation has a permission-bearing master, there is no message, no trigger
            // block and no one-off update.
            if (ruInitialization.Length == 0)
            {
                return;
            }
            OnUserMessage("Definiere Trigger für Datensatzberechtigungen für neue Datensätze in untergeordneten Tabellen für Tabelle " + tableInfo.DisplayName);
            tableInfo.RedundantTriggerCommands += initializeTriggerCommand;
            // The one-off UPDATE fills the permission columns of existing rows from their masters,
            // limited by the collected conditions.
            var updateCommand2 = universalCascadingUpdateStatementHeader + ruInitialization + "\r\nFROM " + B(targetTable.Name) + "\r\n" + rpInitialization + "WHERE " + whereCondition;
            tableInfo.CascadingUpdateCommands += updateCommand2;
        }
	}
}
