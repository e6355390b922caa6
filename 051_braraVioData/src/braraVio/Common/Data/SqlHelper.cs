using System.Data;
using System.Data.Common;
using System.Data.Entity;

namespace braraVio.Common.Data
{
    /// <summary>
    /// Runs a plain SQL command on the connection of an EF data context, inside its transaction when one is given.
    /// </summary>
    public static class SqlHelper
    {
        /// <summary>
        /// Executes the command and returns the number of rows it affected.
        /// </summary>
        public static int ExecuteCommand(string commandText, DbContext context, DbContextTransaction transaction = null)
        {
            using (var command = CreateCommand(commandText, context, transaction))
                return command.ExecuteNonQuery();
        }

        /// <summary>
        /// Executes the command and returns the first column of its first row, or null.
        /// </summary>
        public static object ExecuteScalar(string commandText, DbContext context, DbContextTransaction transaction = null)
        {
            using (var command = CreateCommand(commandText, context, transaction))
            {
                var result = command.ExecuteScalar();
                return result == System.DBNull.Value ? null : result;
            }
        }

        private static DbCommand CreateCommand(string commandText, DbContext context, DbContextTransaction transaction)
        {
            var connection = context.Database.Connection;
            if (connection.State != ConnectionState.Open)
                connection.Open();
            var command = connection.CreateCommand();
            command.CommandText = commandText;
            command.CommandType = CommandType.Text;
            command.Transaction = transaction?.UnderlyingTransaction ?? context.Database.CurrentTransaction?.UnderlyingTransaction;
            return command;
        }
    }
}
