/*
 * Deletes or saves tenants in the metadata database on the EF Core context's connection, following
 * the same open-transaction-commit-close pattern as the table descriptor methods. The interface
 * overloads narrow their argument to Tenant with ArgumentIsOfType and forward it. A closed
 * connection on entry makes a method own the connection and transaction. An open one makes it run
 * inside the caller's transaction and leave commit and close alone. SaveAsync calls
 * [org].[spInsertTenant], reads back the tenant's UniqueId, then saves title translations and
 * properties before clearing the modified state.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Threading.Tasks;

using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage;

using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.SqlProvider.Extensions;
using braraVio.Metadata.Shared;

using TB.ComponentModel;

namespace braraVio.Metadata.SqlProvider.Behaviors
{
    public static class TenantBehavior
    {
        public static async Task DropAsync(this ITenant tenant, MetadataDataContext context)
        {
            await tenant.ArgumentIsOfType<Tenant>().DropAsync(context);
        }

        public static async Task DropAsync(this Tenant tenant, MetadataDataContext context)
        {
            // True only when the connection was closed on entry; every open, begin, commit,
            // rollback and close below depends on this flag.
            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;

            try
            {
                using (var command = context.Database.GetDbConnection().CreateCommand())
                {
                    command.CommandType = CommandType.Text;
                    command.CommandText = "DELETE FROM [org].[Tenants] WHERE [ObjectId] = @objectId";
                    command.Parameters.Add(command.CreateParameter("@objectId", tenant.ObjectId));

                    if (closeOnExit)
                    {
                        await context.Database.OpenConnectionAsync();
                        await context.Database.BeginTransactionAsync();
                    }

                    // Assigned after any transaction is begun so the delete runs in it; it stays
                    // null if the caller's open connection has no transaction.
                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();

                    await command.ExecuteNonQueryAsync();

                    if (context.Database.CurrentTransaction != null && closeOnExit)
                    {
                        await context.Database.CurrentTransaction.CommitAsync();
                    }
                }
            }

            catch (Exception ex)
            {
                if (context.Database.CurrentTransaction != null && closeOnExit)
                {
                    await context.Database.CurrentTransaction.RollbackAsync();
                }

                // Logs the tenant's type name, ObjectId and Name, then rethrows so the caller
                // still sees the failure.
                typeof(TenantBehavior).Logger().Error(ex, $"FAILED dropping {tenant.GetType().Name}: {tenant.ObjectId}|{tenant.Name}");
                throw;
            }

            finally
            {
                if (closeOnExit)
                {
                    await context.Database.CloseConnectionAsync();
                }
            }
        }

        public static async Task SaveAsync(this ITenant tenant, MetadataDataContext context)
        {
            await tenant.ArgumentIsOfType<Tenant>().SaveAsync(context);
        }

        public static async Task SaveAsync(this Tenant tenant, MetadataDataContext context)
        {
            // Same connection handling as DropAsync, but the command is a stored procedure and
            // child data is written after it.
            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;

            try
            {
                using (var command = context.Database.GetDbConnection().CreateCommand())
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = "[org].[spInsertTenant]";
                    command.Parameters.Add(command.CreateParameter("@currentUser"       , context.CurrentUserObjectId));
                    command.Parameters.Add(command.CreateParameter("@objectId"          , tenant.ObjectId));
                    command.Parameters.Add(command.CreateParameter("@name"              , tenant.Name));
                    command.Parameters.Add(command.CreateParameter("@nameExpression"    , tenant.NameExpression));
                    command.Parameters.Add(command.CreateParameter("@comment"           , tenant.Comment));
                    command.Parameters.Add(command.CreateParameter("@staticTitle"       , tenant.StaticTitle));
                    command.Parameters.Add(command.CreateParameter("@titleExpression"   , tenant.TitleExpression));
                    command.Parameters.Add(command.CreateParameter("@permissionObjectId", tenant.PermissionObjectId));
                    command.Parameters.Add(command.CreateParameter("@isBuiltIn"         , tenant.IsBuiltIn));
                    command.Parameters.Add(command.CreateParameter("@cookie"            , tenant.SqlCookie));
                    // InputOutput sends the current UniqueId and receives the id the procedure
                    // stored.
                    command.Parameters.Add(command.CreateParameter("@uniqueId", tenant.UniqueId, ParameterDirection.InputOutput));

                    if (closeOnExit)
                    {
                        await context.Database.OpenConnectionAsync();
                        await context.Database.BeginTransactionAsync();
                    }

                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();

                    await command.ExecuteNonQueryAsync();

                    // A null value returned for @uniqueId sets UniqueId to -1; otherwise the value
                    // is converted to int, e.g. 7 becomes UniqueId 7.
                    tenant.UniqueId = command.Parameters["@uniqueId"].Value?.To<int>() ?? -1;

                    // Translations and properties are saved after the tenant row, on the same
                    // connection and under any current transaction.
                    if (tenant.HasTitleTranslations)
                    {
                        await tenant.TitleTranslations.SaveAsync(context);
                    }

                    if (tenant.HasProperties)
                    {
                        await tenant.PropertyGroupInstance.SaveAsync(context);
                    }

                    // Skipped when the procedure or a child save throws, so a failed save leaves
                    // the tenant marked as modified.
                    tenant.ClearIsModified();

                    if (context.Database.CurrentTransaction != null && closeOnExit)
                    {
                        await context.Database.CurrentTransaction.CommitAsync();
                    }
                }
            }
            catch (Exception)
            {
                // Only a transaction begun in this method is rolled back here before rethrowing.
                if (context.Database.CurrentTransaction != null && closeOnExit)
                {
                    await context.Database.CurrentTransaction.RollbackAsync();
                }

                throw;
            }
            finally
            {
                // Closes only a connection this method opened itself.
                if (closeOnExit)
                {
                    await context.Database.CloseConnectionAsync();
                }
            }
        }
    }
}
