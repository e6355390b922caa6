/*
 * Derives a SqlClient connection string once, from an OLE DB connection string, and stores it as
 * the only shared state. Each query method then opens its own connection, attaches the caller's
 * optional parameters, runs the text command asynchronously, clears the parameters and disposes
 * the connection. The two transactional variants open the connection first, run the command inside
 * a transaction and commit only after it succeeds.
 */
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Threading.Tasks;

namespace braraVio.Components.PDF_Optimizer {
    class AsyncSqlClient {
        /// <summary>
        /// Set only in the constructor, and read by every query method to open a new connection per
        /// call.
        /// </summary>
        private string _asyncConnString;

        /// <summary>
        /// If either the user or the password is empty, it switches to Windows integrated security.
        /// For example, a string with "User ID=" left blank, server "srv" and catalog "db" becomes
        /// "Data Source=srv;Initial Catalog=db;Integrated Security=True;Persist Security
        /// Info=False".
        /// </summary>
        public AsyncSqlClient(string oleDbConnString)
        {
            // Used only to read the parsed Database and DataSource values, and never opened.
            OleDbConnection conn = new(oleDbConnString);
            var connStrParams = new OleDbConnectionStringBuilder(oleDbConnString);
            object usr = connStrParams["User ID"];
            object pwd = connStrParams["Password"];

            if (string.IsNullOrEmpty(usr.ToString()) || string.IsNullOrEmpty(pwd.ToString()))
            {
                _asyncConnString = new SqlConnectionStringBuilder { PersistSecurityInfo = false, IntegratedSecurity = true, InitialCatalog = conn.Database, DataSource = conn.DataSource }.ConnectionString;
            }
            else
            {
                _asyncConnString = new SqlConnectionStringBuilder { PersistSecurityInfo = false, UserID = usr.ToString(), Password = pwd.ToString(), InitialCatalog = conn.Database, DataSource = conn.DataSource }.ConnectionString;
            }
        }

        /// <summary>
        /// Returns a table with no columns when the query yields no rows, because Load is skipped
        /// when HasRows is false.
        /// </summary>
        public async Task<DataTable> GetDataTableAsync(string textQuery, List<SqlParameter>? paramList = null)
        {
            DataTable dt = new();

			using SqlConnection conn = new(_asyncConnString);
                using SqlCommand cmd = new();

                cmd.Connection = conn;
                cmd.CommandText = textQuery;
                cmd.CommandType = CommandType.Text;            
			
				if (paramList is not null)
				{
					foreach (SqlParameter param in paramList)
						cmd.Parameters.Add(param);
				}
					
				await conn.OpenAsync();

                using (SqlDataReader reader = await cmd.ExecuteReaderAsync())
                {
                    if (reader.HasRows)
                        dt.Load(reader);
                }
                // A SqlParameter can belong to only one command's collection at a time, so the
                // parameters are detached here to let the caller reuse the same objects.
                cmd.Parameters.Clear();            
						

			return dt;
        }

        /// <summary>
        /// Returns the first column of the first row. The result is null when there are no rows and
        /// DBNull.Value when that cell is SQL NULL.
        /// </summary>
        public async Task<object?> GetFirstColumnAndRowAsync(string textQuery, List<SqlParameter>? paramList = null)
        {
            object? result = null;

			using SqlConnection conn = new SqlConnection(_asyncConnString);
                using SqlCommand cmd = new SqlCommand();

                cmd.Connection = conn;
                cmd.CommandText = textQuery;
                cmd.CommandType = CommandType.Text;            
			
				if (paramList is not null)
				{
					foreach (SqlParameter param in paramList)
						cmd.Parameters.Add(param);
				}
					
				await conn.OpenAsync();

                result = await cmd.ExecuteScalarAsync(); 

                cmd.Parameters.Clear();

			return result;
        }

        public async Task<object?> GetFirstColumnAndRowInTransactionAsync(string textQuery, List<SqlParameter>? paramList = null)
        {
            object? result = null;

            using (SqlConnection conn = new SqlConnection(_asyncConnString))
            {
                await conn.OpenAsync();

                using (SqlTransaction trans = conn.BeginTransaction())
				{
					using (SqlCommand cmd = new SqlCommand())
					{
						cmd.Connection = conn;
						cmd.CommandText = textQuery;
						cmd.CommandType = CommandType.Text;

						if (paramList is not null)
						{
							foreach (SqlParameter param in paramList)
								cmd.Parameters.Add(param);
						}

						// The command must be enlisted in the connection's pending transaction, or
						// SqlClient refuses to execute it.
						cmd.Transaction = trans;

						result = await cmd.ExecuteScalarAsync();

						cmd.Parameters.Clear();

						// If execution throws, this line is skipped and disposing the transaction
						// rolls the work back.
						trans.Commit();
					}
				}
			}

			return result;
        }
        
        /// <summary>
        /// The returned count is rows affected. It can be -1 for statements that affect no rows,
        /// such as a SELECT.
        /// </summary>
        public async Task<int> ExecuteNonQueryAsync(string textQuery, List<SqlParameter>? paramList = null)
        {
            int rows;

			using SqlConnection conn = new SqlConnection(_asyncConnString);
                using SqlCommand cmd = new SqlCommand();

                cmd.Connection = conn;
                cmd.CommandText = textQuery;
                cmd.CommandType = CommandType.Text;            
			
				if (paramList is not null)
				{
					foreach (SqlParameter param in paramList)
						cmd.Parameters.Add(param);
				}
					
				await conn.OpenAsync();

			rows = await cmd.ExecuteNonQueryAsync(); 

                cmd.Parameters.Clear();

			return rows;
        }

        /// <summary>
        /// Same as ExecuteNonQueryAsync, but the statement's changes persist only if it completes,
        /// because the commit follows execution.
        /// </summary>
        public async Task<int> ExecuteNonQueryInTransactionAsync(string textQuery, List<SqlParameter>? paramList = null)
        {
            int rows;

            using (SqlConnection conn = new SqlConnection(_asyncConnString))
            {
                await conn.OpenAsync();

                using (SqlTransaction trans = conn.BeginTransaction())
				{
					using (SqlCommand cmd = new SqlCommand())
					{
						cmd.Connection = conn;
						cmd.CommandText = textQuery;
						cmd.CommandType = CommandType.Text;

						if (paramList is not null)
						{
							foreach (SqlParameter param in paramList)
								cmd.Parameters.Add(param);
						}

						cmd.Transaction = trans;

						rows = await cmd.ExecuteNonQueryAsync();

						cmd.Parameters.Clear();

						trans.Commit();
					}
				}
			}

			return rows;
        }
    }
}
