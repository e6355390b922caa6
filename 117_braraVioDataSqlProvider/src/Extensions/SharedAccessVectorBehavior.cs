/*
 * Deletes and saves access vectors, which are rows of [org].[AccessVectors] keyed by an owner
 * ObjectId and a reference ObjectId. Both operations run as raw commands on the SharedDataContext
 * connection. Parameters are built with the CreateParameter extension from DataContextBehaviors,
 * so these commands do not depend on SqlParameter. The method opens the connection and runs its
 * own transaction only when the connection was closed; otherwise it uses the caller's. Interface
 * overloads narrow both the vector and the context with Guard.ArgumentIsOfType before forwarding.
 */
using System;
using System.Data;
using System.Threading.Tasks;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts;
using braraVio.Data.Shared;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage;
using TB.ComponentModel;

namespace braraVio.Data.SqlProvider.Extensions
{
    public static class SharedAccessVectorBehavior
    {
        #region  Interface SharedAccessVectorBehavior
        
        public static async Task DropAsync(this IAccessVector vector, SharedDataContext context)
        {
            await DropAsync(Guard.ArgumentIsOfType<SharedAccessVector>(vector), Guard.ArgumentIsOfType<SharedDataContext>(context));
        }

        public static async Task DropAsync(this SharedAccessVector vector, SharedDataContext context)
        {
            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;
            try
            {
                using (var command = context.Database.GetDbConnection().CreateCommand())
                {
                    command.CommandType = CommandType.Text;
                    // The owner and reference ids together select the rows. Every row with that
                    // pair is deleted, and finding none is not an error.
                    command.CommandText = @"DELETE FROM [org].[AccessVectors] WHERE [OwnerObjectId] = @p1 AND [ReferenceObjectId] = @p2";

                    command.Parameters.Add(command.CreateParameter("@p1", vector.OwnerObjectId));
                    command.Parameters.Add(command.CreateParameter("@p2", vector.ReferenceObjectId));

                    if (closeOnExit)
                    {
                        await context.Database.OpenConnectionAsync();
                        await context.Database.BeginTransactionAsync();
                    }

                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                    await command.ExecuteNonQueryAsync();

                    if (closeOnExit && context.Database.CurrentTransaction != null)
                        await context.Database.CurrentTransaction.CommitAsync();
                }
            }
            catch
            {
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

        public static async Task SaveAsync(this IAccessVector vector, SharedDataContext context)
        {
            await SaveAsync(Guard.ArgumentIsOfType<SharedAccessVector>(vector), Guard.ArgumentIsOfType<SharedDataContext>(context));
        }

        /// <summary>
        /// Calls spSaveAccessVector with the current user, both key ids, only those permission
        /// flags that have a value, and the UniqueId as an in-out parameter.
        /// </summary>
        public static async Task SaveAsync(this SharedAccessVector vector, SharedDataContext context)
        {
            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;

            try
            {
                using (var command = context.Database.GetDbConnection().CreateCommand())
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = "[org].[spSaveAccessVector]";

                    command.Parameters.Add(command.CreateParameter("@userObjectId", context.CurrentUserObjectId));

                    command.Parameters.Add(command.CreateParameter("@ownerObjectId", vector.OwnerObjectId));
                    command.Parameters.Add(command.CreateParameter("@referenceObjectId", vector.ReferenceObjectId));

                    // A null flag is left out of the parameter list rather than sent as DBNull, so
                    // the procedure decides its value. For example, a vector with only IsCanRead
                    // set to true sends @isCanRead alone among the five flags.
                    if (vector.IsCanCreate.HasValue)
                        command.Parameters.Add(command.CreateParameter("@isCanCreate", vector.IsCanCreate));

                    if (vector.IsCanDelete.HasValue)
                        command.Parameters.Add(command.CreateParameter("@isCanDelete", vector.IsCanDelete));

                    if (vector.IsCanExecute.HasValue)
                        command.Parameters.Add(command.CreateParameter("@isCanExecute", vector.IsCanExecute));

                    if (vector.IsCanRead.HasValue)
                        command.Parameters.Add(command.CreateParameter("@isCanRead", vector.IsCanRead));

                    if (vector.IsCanUpdate.HasValue)
                        command.Parameters.Add(command.CreateParameter("@isCanUpdate", vector.IsCanUpdate));

                    // This is InputOutput, unlike the Output ids of the property saves, so the
                    // current UniqueId is sent in and the procedure's value comes back.
                    var p = command.CreateParameter("@uniqueId", vector.UniqueId);
                    p.Direction = ParameterDirection.InputOutput;
                    command.Parameters.Add(p);

                    if (closeOnExit)
                    {
                        await context.Database.OpenConnectionAsync();
                        await context.Database.BeginTransactionAsync();
                    }

                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                    await command.ExecuteNonQueryAsync();

                    // A null returned Value gives 0 here, not the -1 used by the property saves.
                    // The parameter is always added above, so the indexer finds it.
                    vector.UniqueId = command.Parameters["@uniqueId"].Value?.To<int>() ?? 0;

                    if (closeOnExit && context.Database.CurrentTransaction != null )
                        await context.Database.CurrentTransaction.CommitAsync(); 
                }
            }
            catch
            {
                // Only a transaction this method began is rolled back, and the exception is
                // rethrown.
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

        #endregion
        
    }
}
