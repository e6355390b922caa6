/*
 * Deletes and saves custom function rows in the metadata database by running ADO.NET commands on
 * the connection behind the Entity Framework context. Each interface overload passes its argument
 * through Guard.ArgumentIsOfType as a CustomFunction and awaits the concrete overload. Both
 * concrete methods handle the connection the same way. If the connection was closed on entry, they
 * open it, work inside a transaction they begin, commit or roll back, and close it. If it was
 * already open, they only attach the command to the context's current transaction, if there is
 * one, and leave commit, rollback and closing to the caller.
 */
using System;
using System.Threading.Tasks;
using System.Data;
using System.Data.Common;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage;
using TB.ComponentModel;
using braraVio.Data.SqlProvider;
using braraVio.Data.SqlProvider.Extensions;
using braraVio.Common.Diagnostics;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Shared;


namespace braraVio.Metadata.SqlProvider.Behaviors
{
    public static class CustomFunctionBehaviors
    {
        public static async Task DropAsync(this ICustomFunction function, MetadataDataContext context)
        {
            await DropAsync(Guard.ArgumentIsOfType<CustomFunction>(function), context);
        }

        public static async Task DropAsync(this CustomFunction function, MetadataDataContext context)
        {
            // Records whether this call owns the connection; only then does it open, begin a
            // transaction, commit, roll back and close, so a caller who opened the connection
            // keeps control of its own transaction.
            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;
            try
            {
                using (var command = context.Database.GetDbConnection().CreateCommand())
                {
                    command.CommandType = CommandType.Text;
                    command.CommandText = "DELETE FROM [org].[CustomFunctions] WHERE [ObjectId] = @objectId";
                    command.Parameters.Add(command.CreateParameter("@objectId", function.ObjectId));

                    if (closeOnExit)
                    {
                        await context.Database.OpenConnectionAsync();
                        await context.Database.BeginTransactionAsync();
                    }
                    // Assigned after opening so the command joins either the transaction begun
                    // above or one the caller already started; with an open connection and no
                    // transaction the delete runs outside any transaction.
                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                    await command.ExecuteNonQueryAsync();
                    // Commits only a transaction this method began.
                    if ((context.Database.CurrentTransaction != null) && closeOnExit)
                        await context.Database.CurrentTransaction.CommitAsync();
                }
            }
            catch (Exception e)
            {
                if ((context.Database.CurrentTransaction != null) && closeOnExit)
                    await context.Database.CurrentTransaction.RollbackAsync();
                // Logged after the rollback, then rethrown unchanged so callers still receive the
                // original exception.
                typeof(CustomFunctionBehaviors).Logger().Error(e, $"FAILED dropping {function.GetType().Name}: {function.ObjectId}|{function.Name}");
                throw;
            }
            finally
            {
                // Runs after success and failure alike, so a connection this method opened never
                // stays open, while a caller's open connection is left as it was.
                if (closeOnExit)
                    await context.Database.CloseConnectionAsync();
            }
        }

        public static async Task SaveAsync(this ICustomFunction function, MetadataDataContext context)
        {
            await SaveAsync(Guard.ArgumentIsOfType<CustomFunction>(function), context);
        }

        public static async Task SaveAsync(this CustomFunction function, MetadataDataContext context)
        {
            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;
            try
            {
                using (var command = context.Database.GetDbConnection().CreateCommand())
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = "[org].[spInsertCustomFunction]";
                    command.Parameters.Add(command.CreateParameter("@currentUser", context.CurrentUserObjectId));
                    command.Parameters.Add(command.CreateParameter("@objectId", function.ObjectId));
                    // Null text members are sent as DBNull.Value; ObjectId, ReturnType and the
                    // current user are passed as they are.
                    command.Parameters.Add(command.CreateParameter("@name", (object)function.Name ?? DBNull.Value));
                    command.Parameters.Add(command.CreateParameter("@expression", (object)function.Expression ?? DBNull.Value));
                    command.Parameters.Add(command.CreateParameter("@arguments", (object)function.ArgumentsValue ?? DBNull.Value));
                    command.Parameters.Add(command.CreateParameter("@returnType", function.ReturnType));
                    command.Parameters.Add(command.CreateParameter("@comment", (object)function.Comment ?? DBNull.Value));
                    // @uniqueId carries the current UniqueId in and the stored procedure's value
                    // back out; it is the only parameter read after execution.
                    command.Parameters.Add(command.CreateParameter("@uniqueId", function.UniqueId, ParameterDirection.InputOutput));

                    if (closeOnExit)
                    {
                        await context.Database.OpenConnectionAsync();
                        await context.Database.BeginTransactionAsync();
                    }
                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                    await command.ExecuteNonQueryAsync();
                    // A null output becomes -1; any other value is converted with To<int>() and
                    // written back onto the function.
                    function.UniqueId = command.Parameters["@uniqueId"].Value?.To<int>() ?? -1;
                    // The property group is saved before the commit, with the connection and any
                    // transaction begun here still open, so if that save throws, the catch below
                    // also rolls back the function row when this method began the transaction.
                    if (function.HasProperties)
                        await function.PropertyGroupInstance.SaveAsync(context);
                    if ((context.Database.CurrentTransaction != null) && closeOnExit)
                        await context.Database.CurrentTransaction.CommitAsync();
                }
            }
            catch (Exception)
            {
                // Like DropAsync, this rolls back only a transaction this method began.
                if (context.Database.CurrentTransaction != null && closeOnExit)
                    await context.Database.CurrentTransaction.RollbackAsync();
                throw;
            }
            finally
            {
                if (closeOnExit)
                    await context.Database.CloseConnectionAsync();
            }
        }
    }
}
