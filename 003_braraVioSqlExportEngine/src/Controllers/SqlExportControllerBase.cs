using ADODB;
using log4net;
using braraVio.Common;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Common.Interop;
using braraVio.Interop.DbServer;
using braraVio.Licensing.Contracts;
using braraVio.Metadata.Contracts;
using braraVio.Security.Contracts;
using braraVio.SqlExport.Engine.ComponentModel;
using System;
using System.Diagnostics;
using System.Linq;
using System.Text.RegularExpressions;
using static System.Environment;

namespace braraVio.SqlExport.Engine.Controllers
{
    /// <summary>
    ///     Provides a base for all export controllers that use methods and members for exporting ODB data to Microsoft SQL
    ///     Server.
    /// </summary>
    public abstract class SqlExportControllerBase : SqlControllerBase
    {
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(SqlExportControllerBase));

        private static readonly object _synclock = new object();

        /// <summary>
        ///     Initializes a new instance of the SqlExportControllerBase class.
        /// </summary>
        /// <param name="options">Sets the export options.</param>
        protected SqlExportControllerBase(ExportOptionsInternal options)
            : base(options)
        {
        }

        /// <summary>
        ///     Appends an update command to an existing commands instance.
        /// </summary>
        /// <param name="commands">The current commands the method shall append to.</param>
        /// <param name="command">The command to append.</param>
        /// <returns>Returns the actualized commands instance.</returns>
        public static string AppendUpdateCommand(ref string commands, string command)
        {
            // An empty string starts a new SET clause, so the first command must be appended to an
            // empty string, not null; later commands are separated by a comma and a line break,
            // e.g. "SET a = 1,\r\nb = 2".
            if (commands.Length == 0)
            {
                commands = "SET ";
            }
            else
            {
                commands = commands + "," + NewLine;
            }

            commands = commands + command;

            return commands;
        }

        /// <summary>
        ///     Appends an update condition to an existing conditions instance and the condition to the condition instance.
        /// </summary>
        /// <param name="commands">The current commands the method shall append to.</param>
        /// <param name="command">The command to append.</param>
        /// <param name="conditions">The current conditions the method shall append to.</param>
        /// <param name="condition">The condition to append.</param>
        public static void AppendUpdateCommandAndCondition(ref string commands, string command, ref string conditions,
            string condition)
        {
            // Commands and conditions are appended as a pair, so each SET item has a matching
            // condition in the OR chain.
            AppendUpdateCommand(ref commands, command);
            AppendUpdateCondition(ref conditions, condition);
        }

        /// <summary>
        ///     Appends an update condition to an existing conditions instance and the conditions to the conditions instance.
        /// </summary>
        /// <param name="conditions">The current conditions the method shall append to.</param>
        /// <param name="condition">The condition to append.</param>
        /// <returns>Returns the actualized conditions instance.</returns>
        public static string AppendUpdateCondition(ref string conditions, string condition)
        {
            // Conditions are combined with OR, so the update applies when any one column differs;
            // an empty string yields the first condition alone.
            if (conditions.Length > 0)
            {
                conditions = conditions + " OR ";
            }

            conditions = conditions + condition;
            return conditions;
        }

        /// <summary>
        ///     Executes the specified command in the data connection.
        /// </summary>
        /// <param name="connection">The ADO connection used to execute the command.</param>
        /// <param name="command">The command to execute.</param>
        /// <param name="options">
        ///     Extra options used for the execution of the command. Normally this is OrgSqlExecuteOptionsEnum.Normal but some
        ///     commands need extra options to succeed.
        /// </param>
        /// <returns>
        ///     Returns a Recordset containing the data as result from the execution of the command in the data
        ///     connection.
        /// </returns>
        public static Recordset ExecuteCommandWithRecordset(Connection connection, string command,
            OrgSqlExecuteOptionsEnum options = OrgSqlExecuteOptionsEnum.CantIgnoreErrors)
        {
            Recordset result = null;

            // ADO states during which another Execute is not started; while the connection is in
            // one of them the loop spins without a delay until the state changes.
            var connectionStateChangeSequence = new[]
            {
                (int) ObjectStateEnum.adStateConnecting,
                (int) ObjectStateEnum.adStateExecuting,
                (int) ObjectStateEnum.adStateFetching
            };
            
            try
            {
                var timer = new Stopwatch();
                timer.Start();

                // The value 1 is adCmdText, so the command string is run as SQL text;
                // adExecuteNoRecords is OR-ed in only when no result rows are wanted.
                int cmdOptions = 1;

                if (options.HasFlag(OrgSqlExecuteOptionsEnum.NoRecords))
                {
                    cmdOptions = cmdOptions | (int)ADODB.ExecuteOptionEnum.adExecuteNoRecords;
                }

                bool success = false;
                bool retried = false;
                // An error with the unspecified HRESULT is retried once; a connection that stays
                // busy keeps this loop running forever.
                while (!success)
                {
                    try
                    {
                        if (connectionStateChangeSequence.Any(p => p == connection.State))
                        {
                            continue;
                        }

                        // We are using ADODB COM interfaces here, which are facing concurrent problems because of their apartment 
                        // unfriendly implementations of various interfaces.
                        lock (_synclock)
                        {
                            // Every Execute across all controllers goes through the one static
                            // lock, so commands run one at a time for the whole process.
                            result = connection.Execute(command, out object _, cmdOptions);
                        }

                        success = true;
                    }
                    catch (System.Runtime.InteropServices.COMException ex)
                    {
                        // Unspecified errors are retried once
                        if (ex.HResult == unchecked((int)0x80004005) && !retried)
                        {
                            retried = true;
                            // Only E_FAIL (0x80004005) is retried, and only once; every other COM error or a repeated one is
                            // rethrown and logged by the outer handler with its HRESULT shown as
                            // eight hex digits.
                            continue;
                        }

                        throw;
                    }
                }

                timer.Stop();
            }
            catch (Exception ex)
            {
                string errorMessage = "ExecuteCommandWithRecordset FAILED" + NewLine + "Command: " + command +
                                      NewLine + string.Format("Error code: {0:x8}", ex.HResult);

                _logger.Error(ex, errorMessage);

                throw;
            }

            return result;
        }

        /// <summary>
        ///     Returns a valid T-SQL SQL-Server 2005 DefaultConstraint.
        /// </summary>
        /// <param name="tableName">The name of the database table.</param>
        /// <param name="fieldName">The name of the database table column.</param>
        /// <param name="defaultValue">Holds the default value of a database table column.</param>
        /// <returns>Returns the default constraint or an empty string if no default value is given.</returns>
        public static string FormatDefaultConstraint(string tableName, string fieldName, string defaultValue)
        {
            if (!string.IsNullOrEmpty(defaultValue))
            {
                // The constraint name is built from the table and column names with no bracketing,
                // e.g. table "T", column "F" and default "0" give "CONSTRAINT __OrgD_T_F DEFAULT
                // 0".
                return "CONSTRAINT __OrgD_" + tableName + "_" + fieldName + " DEFAULT " + defaultValue;
            }

            return string.Empty;
        }

        /// <summary>
        ///     Takes a SQL field expression and renders a SQL string expression to CONVERT to the "target type", for example,
        ///     from "col1" to CONVERT(char(512), col1).
        /// </summary>
        /// <param name="expression">The SQL field expression to format.</param>
        /// <param name="sourceType">The source type of the field expression.</param>
        /// <param name="targetType">The target type of the field expression.</param>
        /// <param name="isTruncation">Returns an indicator whether a conversion may result in a truncation of the data.</param>
        /// <returns>Returns an SQL string expression and as a result indicator for data loss.</returns>
        public static string FormatConvertExpression(string expression, string sourceType, string targetType,
            ref bool isTruncation)
        {
            if (sourceType == targetType)
            {
                return expression;
            }

            string convertExpression;
            // Long text sources are first cut to their first 4000 characters, so the numeric, bit
            // and date checks below work on the cut value; a long-text target keeps the whole
            // value.
            if (sourceType == "ntext" || sourceType == "nvarchar(max)")
            {
                if (targetType == "ntext" || targetType == "nvarchar(max)")
                {
                    return expression;
                }

                convertExpression = "SUBSTRING(" + expression + ", 1, 4000)";
            }
            else
            {
                convertExpression = expression;
            }

            // A uniqueidentifier source is never converted and always becomes NULL, whatever the
            // target type.
            if (sourceType == "uniqueidentifier")
            {
                return "NULL";
            }

            switch (targetType)
            {
                case "float":
                case "int":
                    // A datetime source going to float or int falls out of the switch and gets the
                    // plain CONVERT at the end.
                    if (sourceType != "datetime")
                    {
                        // Values that ISNUMERIC rejects become NULL instead of making the whole
                        // statement fail.
                        return "CASE WHEN ISNUMERIC(" + convertExpression + ") <> 0 THEN " +
                               convertExpression + " ELSE NULL END";
                    }
                    break;

                case "bit":
                    return "CASE WHEN ISNUMERIC(" + convertExpression + ") <> 0 THEN CONVERT(" + targetType +
                           ", " + convertExpression + ") ELSE NULL END";

                case "datetime":
                    // Only float and int sources get a direct CONVERT to datetime; any other
                    // source is checked with ISDATE and becomes NULL when it is not a date.
                    if (sourceType != "float" && sourceType != "int")
                    {
                        return "CASE WHEN ISDATE(" + convertExpression + ") <> 0 THEN " +
                               convertExpression + " ELSE NULL END";
                    }

                    return "CONVERT(" + targetType + ", " + convertExpression + ")";

                case "uniqueidentifier":
                    return "NULL";

                default:
                    // Any target other than the types handled above or a kind of nvarchar cancels
                    // the export.
                    if (!(targetType == "ntext" || targetType == "nvarchar(max)" ||
                          targetType.Like(@"nvarchar\(([0-9]*)\)",
                              RegexOptions.Compiled)))
                    {
                        throw new OperationCanceledException("Unbekannter SQL-Feldtyp: " + targetType);
                    }

                    // Sources with no nvarchar(n) length count as unbounded; a target with no
                    // length counts as 4000 characters.
                    int sourceLength = int.MaxValue;
                    if (sourceType.Like(@"nvarchar\(([0-9]*)\)", RegexOptions.Compiled))
                    {
                        sourceLength =
                            Convert.ToInt32(sourceType.Split(new[] { '(' })[1]
                                .Split(new[] { ')' })[0]);
                    }

                    int targetLength = 4000;
                    if (targetType.Like(@"nvarchar\(([0-9]*)\)", RegexOptions.Compiled))
                    {
                        targetLength =
                            Convert.ToInt32(targetType.Split(new[] { '(' })[1]
                                .Split(new[] { ')' })[0]);
                    }

                    // No change is needed when the target is at least as long as the source, e.g.
                    // nvarchar(50) into nvarchar(100).
                    if (targetLength >= sourceLength)
                    {
                        return expression;
                    }

                    // An unbounded source is cast to nvarchar of the target length; a bounded one
                    // is cut with LEFT, e.g. nvarchar(100) into nvarchar(50) gives LEFT(expr, 50).
                    // Both set isTruncation, which is never reset to false here.
                    if (sourceLength == int.MaxValue)
                    {
                        isTruncation = true;
                        return string.Format("CONVERT(nvarchar({0}), {1})", targetLength, expression);
                    }

                    isTruncation = true;
                    return string.Format("LEFT({0}, {1})", expression, targetLength);
            }

            return "CONVERT(" + targetType + ", " + convertExpression +
                   ")";
        }

        /// <summary>
        ///     Returns a SQL join part.
        /// </summary>
        /// <param name="relation">The tables relation.</param>
        /// <param name="masterTableSubstitute">An other master table, e.g. a temporary one.</param>
        /// <returns>A SQL join part to add to an SQL command.</returns>
        public static string GetJoinExpression(Relation relation, string masterTableSubstitute = "")
        {
            string masterTableName = B(relation.MasterTable.Name);
            string expression = relation.SqlExpression;
            // Every occurrence of the bracketed master table name in the join expression is
            // replaced as plain text, so the substitute must be written exactly as it will appear
            // in the SQL.
            if (masterTableSubstitute.Length > 0)
            {
                expression = expression.Replace(masterTableName, masterTableSubstitute);
                masterTableName = masterTableSubstitute;
            }

            return "JOIN " + masterTableName + " ON " + expression;
        }

        /// <summary>
        ///     Retrieves the DML commands to update redundant fields in a SQL table.
        /// </summary>
        /// <param name="columnName">The field name to update.</param>
        /// <param name="expression">The DML expression to update the detail table column.</param>
        /// <param name="command">The retrieved DML command to execute.</param>
        /// <param name="condition">The retrieved DML condition expression for skipping the execution.</param>
        /// <param name="columnPrefix">The column to update prefixed with an optional prefix.</param>
        public static void GetRedundantFieldUpdateCommandAndCondition(string columnName, string expression,
            out string command, out string condition, string columnPrefix = "")
        {
            command = columnName + " = " + expression;
            if (columnPrefix.Length > 0)
            {
                // The prefix is applied only to the condition; the SET part keeps the plain column
                // name, as the UPDATE syntax needs.
                columnName = columnPrefix + '.' + columnName;
            }

            // The IS NULL check is needed because "<>" is not true against NULL, so NULL columns
            // would otherwise never be updated.
            condition = "(" + columnName + " <> " + expression + ") OR (" + columnName + " IS NULL)";
        }

        /// <summary>
        ///     Retrieves a SQL DML query for updating DoInformator's database property storage.
        /// </summary>
        /// <param name="property">The name of a database property.</param>
        /// <param name="value">The value of a database property.</param>
        /// <returns>Returns an SQL DML query text.</returns>
        public static string GetSetDbPropQuery(string property, string value)
        {
            // Both values are placed inside quoted literals, so single quotes are doubled first; a
            // null input stays null.
            string escapedProperty = EscapeSqlLiteral(property);
            string escapedValue = EscapeSqlLiteral(value);

            // The INSERT gives no column list, so it relies on the table's column order being
            // Name, Value.
            return "IF NOT EXISTS (SELECT * FROM dbo." + B("__Org_DbProps") + " WHERE Name = '" + escapedProperty + "')" + NewLine +
                   "INSERT INTO dbo." + B("__Org_DbProps") + " VALUES ('" + escapedProperty + "', '" + escapedValue + "')" + NewLine +
                   "ELSE" + NewLine +
                   "UPDATE dbo." + B("__Org_DbProps") + " SET " + B("Value") + " = '" + escapedValue + "' WHERE " + B("Name") + " = '" + escapedProperty + "'";
        }

        /// <summary>
        ///     Escapes single quotes for the use of a text inside a SQL string literal.
        /// </summary>
        /// <param name="text">The text to escape.</param>
        /// <returns>Returns the escaped text.</returns>
        private static string EscapeSqlLiteral(string text)
        {
            return text?.Replace("'", "''");
        }

        /// <summary>
        ///     Returns a value indicating whether the specified ADO recordset is not EOF and not closed.
        /// </summary>
        /// <param name="recordset">The recordset to check.</param>
        /// <returns>Returns true if the specified ADO recordset is not EOF and not closed, false otherwise.</returns>
        public static bool IsOpenAndNotEof(Recordset recordset)
        {
            return recordset != null && (recordset.State & (int)ObjectStateEnum.adStateOpen) != 0 && !recordset.EOF;
        }

        /// <summary>
        ///     Takes a dictionary of SQL field definitions and renders it as comma separated string for direct use in a SQL
        ///     query.
        /// </summary>
        /// <param name="tableInfo">The information on the table</param>
        /// <param name="pass">The transformation cycle, indicating which fields to use.</param>
        /// <returns>Returns a dictionaries joined keys and values. It can be used in SQL DML query scripts.</returns>
        public static string JoinFieldDefinitionStringFromDictFieldTypes(
            braraVio.SqlExport.Engine.Model.TableInformation tableInfo,
            braraVio.SqlExport.Engine.Model.TableInformation.TransformationCycleEnum pass = braraVio.SqlExport.Engine.Model.TableInformation.TransformationCycleEnum.TRANSFORMATION_CYCLE_FIRST)
        {
            var dict = tableInfo.AddFieldTypesDictionary(pass);
            if (dict.Count == 0)
            {
                return string.Empty;
            }

            string fieldDefinition = string.Empty;
            foreach (string s in dict.Keys)
            {
                if (fieldDefinition.Length > 0)
                {
                    fieldDefinition += ", ";
                }

                fieldDefinition = fieldDefinition + B(s) + " " + dict[s];
            }

            return fieldDefinition;
        }

        /// <summary>
        ///     Normalizes a given SQL-Query. This means, extra whitespace will be removed, while strings quotet with ', " or []
        ///     will
        ///     not be altered in any way.
        /// </summary>
        /// <param name="query">The SQL-Query to normalize.</param>
        /// <returns>A normalized SQL-Query.</returns>
        public static string NormalizeSqlQuery(string query)
        {
            int queryLength = query.Length;
            var delimiter = string.Empty;
            var result = string.Empty;

            // The loop counts from 1 to keep the offsets used with Substring; a quote or an
            // opening bracket starts a literal that is copied unchanged.
            for (int i = 1; i <= queryLength; i++)
            {
                var tmp = query.Substring(i - 1, 1);
                switch (tmp)
                {
                    case "\"":
                    case "'":
                        delimiter = tmp;
                        break;
                    case "[":
                        delimiter = @"]";
                        break;
                    case " ":
                    case "\t":
                    case "\n":
                    case "\r":
                        // Any whitespace is folded into one space. A run of whitespace ends at the
                        // first character other than CR, LF or tab, so extra spaces are folded
                        // later by the regex.
                        do
                        {
                            i++;
                            if (i > queryLength)
                            {
                                break;
                            }

                            tmp = query.Substring(i - 1, 1);
                        } while ("\r\n\t".Contains(tmp));

                        i--;
                        tmp = " ";
                        break;
                }

                result += tmp;

                if (delimiter.Length > 0)
                {
                    int j = i + 1;
                    while (j <= queryLength)
                    {
                        tmp = query.Substring(j - 1, 1);
                        result += tmp;
                        // A doubled closing delimiter, e.g. '' inside a quoted string, is copied
                        // as an escaped character and does not end the literal.
                        if (tmp == delimiter && j < queryLength)
                        {
                            string nextCharacter = query.Substring(j + 1 - 1, 1);
                            if (nextCharacter != delimiter)
                            {
                                break;
                            }

                            result += nextCharacter;
                            j++;
                        }

                        j++;
                    }

                    i = j;
                }

                delimiter = string.Empty;
            }

            result = Regex.Replace(result, "[ ]{2,}", " ");
            // Brackets are removed after spaces are folded, so "[a b]" and "a b" normalize the
            // same way.
            return result.Replace("[", string.Empty).Replace("]", string.Empty)
                .Trim();
        }

        /// <summary>
        ///     Safely closes a ADO recordset and releases the underlying COM instance.
        /// </summary>
        /// <param name="recordset">The ADO recordset to close.</param>
        public static void SafeClose(Recordset recordset)
        {
            // Any error while closing or releasing is ignored, so this call never throws.
            try
            {
                if (recordset == null)
                {
                    return;
                }

                if ((recordset.State & (int)ObjectStateEnum.adStateOpen) != 0)
                {
                    recordset.Close();
                }

                recordset.ReleaseIfComObject(forceRelease: false);
            }
            catch
            {
            }
        }
    }
}
