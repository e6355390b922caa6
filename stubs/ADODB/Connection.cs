// Stand-in for ADODB's Connection, _Connection, Errors and Error (ActiveX Data Objects interop; Mono
// has no OLE DB): the OLE DB connection string (Provider=SQLOLEDB) is opened without its provider
// through System.Data.SqlClient; commands run on that connection and their rows come back as a
// Recordset; a failed command leaves the server's errors in Errors.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;

namespace ADODB
{
    public interface _Connection
    {
        Errors Errors { get; }

        int State { get; }

        Recordset Execute(string CommandText, out object RecordsAffected, int Options = -1);

        void Close();
    }

    public class Connection : _Connection
    {
        private SqlConnection _connection;

        public string ConnectionString { get; set; }

        public int CommandTimeout { get; set; } = 30;

        public Errors Errors { get; } = new Errors();

        public int State => _connection?.State == ConnectionState.Open ? (int)ObjectStateEnum.adStateOpen : (int)ObjectStateEnum.adStateClosed;

        internal SqlConnection SqlConnection => _connection ?? throw new InvalidOperationException("The connection is closed.");

        /// <summary>
        /// Options is ignored here, so adAsyncConnect does not connect in the background as it does
        /// in ADO.
        /// </summary>
        public void Open(string ConnectionString = "", string UserID = "", string Password = "", int Options = -1)
        {
            if (!string.IsNullOrEmpty(ConnectionString)) this.ConnectionString = ConnectionString;
            var builder = new DbConnectionStringBuilder { ConnectionString = this.ConnectionString };
            builder.Remove("Provider");
            if (!string.IsNullOrEmpty(UserID)) builder["User ID"] = UserID;
            if (!string.IsNullOrEmpty(Password)) builder["Password"] = Password;
            var connection = new SqlConnection(builder.ConnectionString);
            Run(connection.Open);
            _connection = connection;
        }

        public Recordset Execute(string CommandText, out object RecordsAffected, int Options = -1)
        {
            using (SqlCommand command = CreateCommand(CommandText))
            {
                // Only adExecuteNoRecords is read from Options. Command-type flags such as
                // adCmdStoredProc, which ADO honours, are ignored, so CommandText always runs as
                // text.
                if (Options != -1 && (Options & (int)ExecuteOptionEnum.adExecuteNoRecords) != 0)
                {
                    RecordsAffected = Run(command.ExecuteNonQuery);
                    return null;
                }

                Recordset recordset = Run(() => Recordset.FromCommand(command));
                RecordsAffected = recordset.RecordsAffected;
                return recordset;
            }
        }

        /// <summary>
        /// Only the catalogs and tables rowsets exist here, and any other schema throws
        /// NotSupportedException. ADO's SQL Server provider also serves columns, indexes,
        /// procedures and more.
        /// </summary>
        public Recordset OpenSchema(SchemaEnum Schema, object Restrictions = null, object SchemaID = null)
        {
            // The schema rowsets in the columns that OLE DB gives them.
            object[] restrictions = Restrictions as object[] ?? new object[0];
            SqlCommand command;
            switch (Schema)
            {
                case SchemaEnum.adSchemaCatalogs:
                    command = CreateCommand("SELECT name AS CATALOG_NAME, CAST(NULL AS nvarchar(255)) AS DESCRIPTION FROM sys.databases ORDER BY name");
                    break;
                case SchemaEnum.adSchemaTables:
                    command = CreateCommand("SELECT TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME, CASE TABLE_TYPE WHEN 'BASE TABLE' THEN 'TABLE' ELSE TABLE_TYPE END AS TABLE_TYPE FROM INFORMATION_SCHEMA.TABLES " +
                                            "WHERE (@catalog IS NULL OR TABLE_CATALOG = @catalog) AND (@schema IS NULL OR TABLE_SCHEMA = @schema) AND (@name IS NULL OR TABLE_NAME = @name) " +
                                            "AND (@type IS NULL OR CASE TABLE_TYPE WHEN 'BASE TABLE' THEN 'TABLE' ELSE TABLE_TYPE END = @type)");
                    string[] names = { "@catalog", "@schema", "@name", "@type" };
                    for (int i = 0; i < names.Length; i++)
                    {
                        object value = i < restrictions.Length ? restrictions[i] : null;
                        command.Parameters.Add(names[i], SqlDbType.NVarChar, 128).Value = value ?? DBNull.Value;
                    }
                    break;
                default:
                    throw new NotSupportedException("Schema " + Schema);
            }

            using (command)
            {
                return Run(() => Recordset.FromCommand(command));
            }
        }

        public void Close()
        {
            if (_connection == null) throw new InvalidOperationException("The connection is closed.");
            _connection.Dispose();
            _connection = null;
        }

        private SqlCommand CreateCommand(string commandText)
        {
            SqlCommand command = SqlConnection.CreateCommand();
            command.CommandText = commandText;
            command.CommandTimeout = CommandTimeout;
            return command;
        }

        private void Run(Action action) => Run(() => { action(); return 0; });

        // As ADO does, the errors of the last failed call stand in Errors.
        private T Run<T>(Func<T> action)
        {
            Errors.Clear();
            try
            {
                return action();
            }
            catch (SqlException ex)
            {
                foreach (SqlError error in ex.Errors) Errors.Add(new Error(error.Message));
                throw;
            }
        }
    }

    public class Errors : IEnumerable
    {
        private readonly List<Error> _errors = new List<Error>();

        public int Count => _errors.Count;

        public Error this[object index] => _errors[Convert.ToInt32(index)];

        public IEnumerator GetEnumerator() => _errors.GetEnumerator();

        internal void Add(Error error) => _errors.Add(error);

        internal void Clear() => _errors.Clear();
    }

    public class Error
    {
        internal Error(string description)
        {
            Description = description;
        }

        public string Description { get; }
    }
}
