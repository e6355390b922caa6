/*
 * Saves an authentication record by running a stored procedure on the data context's own
 * connection, passing the context's current user, the record's object id and its hash value. If
 * the connection was closed on entry, the method opens it, begins and commits its own transaction,
 * and closes it again. If it was already open, the command joins whatever transaction the context
 * holds. Failures are logged and rethrown.
 */
using System;
using System.Data;
using System.Data.Common;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage;
using Microsoft.EntityFrameworkCore.Storage.ValueConversion;
using Microsoft.Data.SqlClient;
using braraVio.Common.Diagnostics;
using braraVio.Security.Data;

namespace braraVio.Security.Shared.SqlProvider.Behaviors
{
    public static class AuthenticationBehavior
    {
        public static async System.Threading.Tasks.Task SaveAsync(this AuthenticationInfo authentication, AuthenticationDataContext context)
        {
            Guard.ArgumentNotNull(authentication, nameof(authentication));
            Guard.ArgumentNotNull(context, nameof(context));
            // A save needs a registered current user, and Guid.Empty means none was set, so the
            // call fails before touching the connection.
            if (context.CurrentUserObjectId == Guid.Empty)
                throw new InvalidOperationException("No current user registered with the data context");
            // This is captured once, before any work. A connection the caller opened stays open
            // and its transaction untouched; only a closed one is managed here.
            var closeOnExit = RelationalDatabaseFacadeExtensions.GetDbConnection(context.Database).State != ConnectionState.Open;
            try
            {
                using (DbCommand command = RelationalDatabaseFacadeExtensions.GetDbConnection(context.Database).CreateCommand())
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = "[org].[spInsertAuthentication]";
                    command.Parameters.Add(new SqlParameter("@currentUser", context.CurrentUserObjectId));
                    command.Parameters.Add(new SqlParameter("@referenceObjectId", authentication.ObjectId));
                    command.Parameters.Add(new SqlParameter("@hashValue", authentication.HashValue));
                 
                    // This output parameter receives the id the procedure reports, and it is read
                    // after execution.
                    SqlParameter returnValue = new SqlParameter("@uniqueId", SqlDbType.Int);
                    returnValue.Direction = ParameterDirection.Output;
                    command.Parameters.Add(returnValue);
                    if (closeOnExit)
                    {
                        await RelationalDatabaseFacadeExtensions.OpenConnectionAsync(context.Database);
                        await context.Database.BeginTransactionAsync();
                    }

                    // SqlClient rejects commands on a connection with a pending local transaction
                    // unless they carry that transaction, so it is attached explicitly.
                    command.Transaction = context.Database.CurrentTransaction == null ? null : DbContextTransactionExtensions.GetDbTransaction(context.Database.CurrentTransaction);

                    await command.ExecuteNonQueryAsync();
                    if (closeOnExit)
                        await context.Database.CurrentTransaction.CommitAsync();
                    // An existing positive id is kept: a UniqueId of 7 stays 7, while 0 takes the
                    // procedure's output only when that came back as an int, so a DBNull output is
                    // ignored.
                    if (authentication.UniqueId <= 0)
                    {
                        if (command.Parameters["@uniqueId"].Value is int)
                            authentication.UniqueId = (int) command.Parameters["@uniqueId"].Value;
                    }
                }
            }
            catch (Exception ex)
            {
                // Only a transaction this method began is rolled back, not one the caller began.
                if (context.Database.CurrentTransaction != null && closeOnExit)
                    await context.Database.CurrentTransaction.RollbackAsync();
                typeof(AuthenticationBehavior).Logger().Error(ex);
                throw;
            }
            finally
            {
                // This runs on success and failure alike, closing only a connection this method
                // opened.
                if (closeOnExit)
                    await RelationalDatabaseFacadeExtensions.CloseConnectionAsync(context.Database);
            }
        }
    }
}
