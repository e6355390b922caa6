/*
 * Runs caller-supplied SQL through one QueryBuilder per instance and turns the results into
 * attribute models, a marked-row count or a single integer. Each public method follows the same
 * path: it sets the command text, lets QueryBuilder execute it, and closes the connection in a
 * finally block. Close errors are swallowed there so the original exception is the one that
 * reaches the caller. Failures are logged and then rethrown.
 */
using System;
using System.Collections.Generic;
using log4net;
using System.Reflection;
using braraVio.CRM.AttributeFilterWizard.Model;
using braraVio.Interop.Data;

namespace braraVio.CRM.AttributeFilterWizard.DbServer
{
    internal class DataReader
    {
        private static readonly ILog _log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        /// <summary>
        /// Every call on this instance reuses this builder, so its command text and connection are
        /// shared.
        /// </summary>
        private QueryBuilder _queryBuilder;

        public DataReader()
        {
            _queryBuilder = new QueryBuilder();
        }

        /// <summary>
        /// Expects columns in this order: table, group, attribute, value, valid flag, optional
        /// count, obsolete flag, attribute table name and display name.
        /// </summary>
        public List<AttributeModel> ReadAllAttributes(string commandText)
        {
            var list = new List<AttributeModel>();
            try
            {
                _queryBuilder.SetCommandText(commandText);
                _queryBuilder.OpenConnection();
                var reader = _queryBuilder.Command.ExecuteReader();
                // A null reader gives an empty list.
                if (reader == null) return list;
                while (reader.Read())
                {
                    var attr = new AttributeModel();
                    // Errors are caught per row, so one bad row is still added with placeholders
                    // instead of ending the whole read.
                    try
                    {
                        attr.TableName = DBNull.Value == reader[0] ? "" : (string) reader[0];
                        attr.Group = DBNull.Value == reader[1] ? "" : (string) reader[1];
                        attr.Attribute = DBNull.Value == reader[2] ? "" : (string) reader[2];
                        attr.Value = DBNull.Value == reader[3] ? "" : (string) reader[3];
                        // True only for a non-null integer 1, so 0 or DBNull both give false.
                        attr.IsValid = DBNull.Value != reader[4] && (int)reader[4] == 1;
                        // The count column is read only when more than five columns come back.
                        if (reader.FieldCount > 5) { attr.Count = (int)reader[5]; }
                        attr.IsObsolete = DBNull.Value != reader[6] && (int) reader[6] == 1;
                        attr.AttributeTableName = DBNull.Value == reader[7] ? "" : (string)reader[7];
                        // A null display name falls back to TableName, for example "Customer" when
                        // column 8 is DBNull.
                        attr.TableDisplayName = DBNull.Value == reader[8] ? attr.TableName : (string)reader[8];
                    }
                    catch (Exception ex)
                    {
                        if (_log.IsErrorEnabled) { _log.Error(ex.ToString()); }
                        if (string.IsNullOrEmpty(attr.TableName)) { attr.TableName = "<Load error>"; }
                        if (string.IsNullOrEmpty(attr.Group)) { attr.Group = "<Load error>"; }
                        if (string.IsNullOrEmpty(attr.Value)) { attr.Value = "<Load error>"; }
                        // The exception message is appended to Value so the failure shows in the
                        // row itself.
                        attr.Value = attr.Value + " " + ex.Message;
                    }

                    list.Add(attr);
                }

                reader.Close();
            }
            catch (Exception ex)
            {
                if (_log.IsErrorEnabled) { _log.Error(ex.ToString()); }
                throw ex;
            }
            finally
            {
                try { _queryBuilder.CloseConnection(); } catch { }
            }

            return list;
        }


        /// <summary>
        /// Clears old marks first, then marks the main table, and touches the related table only if
        /// the main step marked rows. Returns the main table's row count. Each ExecuteQuery opens
        /// and closes the connection itself, and no transaction is begun here.
        /// </summary>
        public int MarkRecords(string deleteMarksCommand, string markMainTableCommand, string markRelatedTableCommand)
        {
            try
            {
                _queryBuilder.SetCommandText(deleteMarksCommand);
                _queryBuilder.ExecuteQuery();

                _queryBuilder.SetCommandText(markMainTableCommand);
                var count = _queryBuilder.ExecuteQuery();

                // For example, a count of 0 skips the related-table command and returns 0.
                if (count > 0)
                {
                    _queryBuilder.SetCommandText(markRelatedTableCommand);
                    _queryBuilder.ExecuteQuery();
                }

                return count;
            }
            catch (Exception ex)
            {
                if (_log.IsErrorEnabled) { _log.Error(ex.ToString()); }
                throw;
            }
            finally { try { _queryBuilder.CloseConnection(); } catch { } }
        }

        /// <summary>
        /// Runs a scalar command and unboxes its first cell as int. A null result or a non-int
        /// value makes the cast throw, and that exception is logged and rethrown.
        /// </summary>
        public int Result(string command)
        {
            var order = 0;

            try
            {
                _queryBuilder.SetCommandText(command);
                order = (int) _queryBuilder.GetFirstColumnAndRow();
            }
            catch (Exception ex)
            {
                if (_log.IsErrorEnabled) {_log.Error(ex.ToString()); }
                throw;
            }
            finally{try {_queryBuilder.CloseConnection();}catch{}}

            return order;
        }
    }
}
