/*
 * Wraps one OleDbConnection and one reused OleDbCommand, built from the connection string of
 * Server.OrgDB. Server.OrgDB must therefore be set before an instance is created. Callers set the
 * command text and then call an execute method; most of these open the connection, run the command
 * and close it again. For transactions, BeginTransaction opens the connection and attaches the
 * transaction to the command. ExecuteQueryInTransaction then runs statements without opening or
 * closing anything, and CommitTransaction or RollbackTransaction ends the transaction and closes
 * the connection.
 */
using System;
using System.Data;
using System.Linq;
using System.Reflection;
using System.Data.OleDb;
using log4net;
using System.Collections.Generic;

namespace braraVio.CRM.AttributeFilterWizard.DbServer
{
    internal class QueryBuilder
    {
        private static readonly ILog _log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        private OleDbConnection _conn;
        private OleDbTransaction _transaction;
        private readonly string _connectionString;
        /// <summary>
        /// Shared by every call, so command text and any attached transaction persist between
        /// operations.
        /// </summary>
        private readonly OleDbCommand _cmd;

        public OleDbCommand Command { get { return _cmd; } }

        public QueryBuilder()
        {
            _connectionString = GetConnectionString();
            _conn = new OleDbConnection
            {
                ConnectionString = _connectionString
            };
            _cmd = new OleDbCommand
            {
                Connection = _conn
            };
        }

        /// <summary>
        /// Open errors are only logged, so a failed open surfaces later, when the command executes
        /// on a closed connection.
        /// </summary>
        public void OpenConnection()
        {
            try
            {
                if (_conn.State != ConnectionState.Open)
                    _conn.Open();
            }
            catch (Exception ex)
            {
                if (_log.IsErrorEnabled) { _log.Error(ex.ToString()); }
            }
        }

        /// <summary>
        /// Close errors are logged and swallowed, so callers can call this freely, even on an
        /// already closed connection.
        /// </summary>
        public void CloseConnection()
        {
            try
            {
                if (_conn.State != ConnectionState.Closed)
                    _conn.Close();
            }
            catch (Exception ex)
            {
                if (_log.IsErrorEnabled) { _log.Error(ex.ToString()); }
            }
        }

        private string GetConnectionString()
        {
            // Throws a NullReferenceException if Server.OrgDB has not been assigned.
            return ((braraVio.Interop.DbServer._Database)Server.OrgDB).ConnectionString;
        }

        public void BeginTransaction()
        {
            if (_conn == null) { return; }
            OpenConnection();
            _transaction = _conn.BeginTransaction();
            // Attaching the transaction makes later ExecuteQueryInTransaction calls run inside it.
            _cmd.Transaction = _transaction;
        }

        public void CommitTransaction()
        {
            if (_transaction == null) { return; }
            _transaction.Commit();
            CloseConnection();
        }

        public void RollbackTransaction()
        {
            if (_transaction == null) { return; }
            _transaction.Rollback();
            CloseConnection();
        }

        public void SetCommandText(string commandText)
        {
            _cmd.CommandType = CommandType.Text;
            _cmd.CommandText = commandText;
        }

        /// <summary>
        /// Reports failure through the out parameter instead of throwing. On error it returns
        /// whatever rows were filled, possibly none.
        /// </summary>
        public DataTable GetDataTable(out Exception exc)
        {
            exc = null;

            var dt = new DataTable();
            try
            {
                var sqldA = new OleDbDataAdapter();

                OpenConnection();

                sqldA.SelectCommand = _cmd;
                sqldA.Fill(dt);

                CloseConnection();
            }
            catch (Exception ex) {
                exc = ex;
            }
            finally { CloseConnection(); }

            return dt;
        }

        public List<string> GetRecordList(int pColumnIndex)
        {
            var dt = new DataTable();
            try { var sqldA = new OleDbDataAdapter(); OpenConnection(); sqldA.SelectCommand = _cmd; sqldA.Fill(dt); CloseConnection(); }
            catch (Exception ex) { throw ex; }

            // ToString turns DBNull cells into empty strings.
            return dt.Rows.Cast<DataRow>().Select(row => row[pColumnIndex].ToString()).ToList();
        }

        public List<string> GetRecordList(string pColumnName)
        {
            var dt = new DataTable();
            try { var sqldA = new OleDbDataAdapter(); OpenConnection(); sqldA.SelectCommand = _cmd; sqldA.Fill(dt); CloseConnection(); }
            catch (Exception ex) { throw ex; }

            // Cast<string> throws InvalidCastException for any non-string cell, including DBNull.
            return dt.Rows.Cast<DataRow>().Select(row => row[pColumnName]).Cast<string>().ToList();
        }

        public object GetFirstColumnAndRow()
        {
            object result = null;
            try
            {
                OpenConnection();
                // Returns the first column of the first row, or null when there are no rows.
                result = _cmd.ExecuteScalar();
                CloseConnection();
            }
            catch { throw; }
            return result;
        }

        public int ExecuteQuery()
        {
            int result;
            try
            {
                OpenConnection();
                // Returns the provider's affected-row count.
                result = _cmd.ExecuteNonQuery();
                CloseConnection();
            }
            catch { throw; }
            return result;
        }

        /// <summary>
        /// Neither opens nor closes the connection, so BeginTransaction must have been called
        /// first, and Commit or Rollback must follow.
        /// </summary>
        public int ExecuteQueryInTransaction()
        {
            try { return _cmd.ExecuteNonQuery(); }
            catch (Exception ex) { throw ex; }
        }
    }
}
