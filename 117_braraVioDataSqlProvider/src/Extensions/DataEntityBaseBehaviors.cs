/*
 * Deletes one entity row, matched by ObjectId, from a table named by the caller. The interface
 * overload only narrows its arguments with Guard.ArgumentIsOfType and forwards them to the
 * concrete overload, which runs the command.
 */
using System.Data;
using System.Threading.Tasks;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage;

namespace braraVio.Data.SqlProvider.Extensions
{
    public static class DataEntityBaseBehaviors
    {
        #region  Interface DataEntityBaseBehavior
        
        public static async Task DropAsync(this IDataEntityBase entry, string entity, SharedDataContext context)
        {
            await DropAsync(Guard.ArgumentIsOfType<DataEntityBase>(entry), entity, Guard.ArgumentIsOfType<SharedDataContext>(context));
        }

        public static async Task DropAsync(this DataEntityBase entry, string entity, SharedDataContext context)
        {
            // Records whether this call owns the connection. If the connection was closed, this
            // method opens it, begins its own transaction, commits or rolls back that transaction
            // and closes the connection again. If it was already open, any transaction in progress
            // is left for the caller to finish.
            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;
            try
            {
                using (var command = context.Database.GetDbConnection().CreateCommand())
                {
                    command.CommandType = CommandType.Text;
                    // A bare table name is bracket-quoted in the org schema with any closing bracket
                    // doubled ("a]b" becomes [org].[a]]b]); a name already given as "[org].[...]" is used as is.
                    command.CommandText = $"DELETE FROM {(entity?.StartsWith("[") == true ? entity : $"[org].[{entity?.Replace("]", "]]")}]")} WHERE [ObjectId] = @objectId";

                    command.Parameters.Add(command.CreateParameter("@objectId", entry.ObjectId));

                    if (closeOnExit)
                    {
                        await context.Database.OpenConnectionAsync();
                        await context.Database.BeginTransactionAsync();
                    }

                    // A command made from the raw connection must be enlisted in the EF Core
                    // transaction explicitly. This is null when a caller's open connection has no
                    // current transaction.
                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                    await command.ExecuteNonQueryAsync();

                    if (context.Database.CurrentTransaction != null && closeOnExit)
                        await context.Database.CurrentTransaction.CommitAsync();
                }
            }
            catch (System.Exception ex)
            {
                if (context.Database.CurrentTransaction != null && closeOnExit)
                    await context.Database.CurrentTransaction.RollbackAsync();
                // Logs the entity's type name, ObjectId and Name, then rethrows the original
                // exception unchanged.
                typeof(CommandBehavior).Logger().Error(ex, $"FAILED dropping {entry.GetType().Name}: {entry.ObjectId}|{entry.Name}");
                throw;
            }
            finally
            {
                if (closeOnExit)
                    await context.Database.CloseConnectionAsync();
            }
        }
        
        #endregion
    }
}
