/*
 * Deletes or saves table descriptors in the metadata database by running ADO.NET commands on the
 * EF Core context's own connection. Each interface overload narrows its argument with
 * ArgumentIsOfType and forwards it to the TableDescriptor overload. Both concrete methods follow
 * one pattern. If the connection is closed on entry, they open it, begin a transaction, commit on
 * success, roll back on failure and close it again. If it is already open, they run inside
 * whatever transaction the caller holds and leave commit and close to the caller. SaveAsync writes
 * the descriptor through a stored procedure, then saves its child collections on the same
 * connection and transaction.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Threading.Tasks;

using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage;

using braraVio.Common.Diagnostics;
using braraVio.Data.SqlProvider.Extensions;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Shared;

using TB.ComponentModel;

namespace braraVio.Metadata.SqlProvider.Behaviors
{
    public static class TableDetailsBehaviors
    {
        /// <summary>
        /// Entry point for callers that hold only the interface; ArgumentIsOfType supplies the
        /// TableDescriptor that the concrete overload works on.
        /// </summary>
        public static async Task DropAsync(this ITableDetails descriptor, MetadataDataContext context)
        {
            await descriptor.ArgumentIsOfType<TableDescriptor>().DropAsync(context);
        }

        /// <summary>
        /// Removes the [org].[TableDescriptors] row whose ObjectId matches the descriptor; nothing
        /// else is deleted by this method itself.
        /// </summary>
        public static async Task DropAsync(this TableDescriptor descriptor, MetadataDataContext context)
        {
            // Read before any work, this flag marks whether this call owns the connection and
            // transaction. Closed on entry (true) means open, begin, commit or roll back, then
            // close. Open on entry (false) means only the command runs.
            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;

            try
            {
                using (var command = context.Database.GetDbConnection().CreateCommand())
                {
                    command.CommandType = CommandType.Text;
                    command.CommandText = "DELETE FROM [org].[TableDescriptors] WHERE [ObjectId] = @objectId";
                    // The id is bound as a parameter rather than spliced into the SQL text.
                    command.Parameters.Add(command.CreateParameter("@objectId", descriptor.ObjectId));

                    if (closeOnExit)
                    {
                        // Opened through the context, matching the close through the context in
                        // the finally block.
                        await context.Database.OpenConnectionAsync();
                        await context.Database.BeginTransactionAsync();
                    }

                    // Set after BeginTransactionAsync so the command joins the transaction just
                    // begun or the caller's one; if the caller left the connection open with no
                    // transaction, this is null and the delete runs on its own.
                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();

                    await command.ExecuteNonQueryAsync();

                    // Commits only a transaction this call began; a caller's transaction stays
                    // open for the caller to finish.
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

                // The type name, ObjectId and Name are logged before rethrowing, so the failure is
                // recorded even if a caller catches the exception.
                typeof(TableDetailsBehaviors).Logger().Error(ex, $"FAILED dropping {descriptor.GetType().Name}: {descriptor.ObjectId}|{descriptor.Name}");
                throw;
            }

            finally
            {
                // Closes only a connection this call opened; a connection the caller opened is
                // left open.
                if (closeOnExit)
                {
                    await context.Database.CloseConnectionAsync();
                }
            }
        }

        public static async Task SaveAsync(this ITableDetails table, MetadataDataContext context)
        {
            await table.ArgumentIsOfType<TableDescriptor>().SaveAsync(context);
        }

        /// <summary>
        /// Writes the descriptor with [org].[spInsertTableDescriptor], stores the id the procedure
        /// returns, then saves translations, fields, indexes, relations and properties in that
        /// order within one connection and transaction scope.
        /// </summary>
        public static async Task SaveAsync(this TableDescriptor descriptor, MetadataDataContext context)
        {
            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;

            try
            {
                using (var command = context.Database.GetDbConnection().CreateCommand())
                {
                    // An empty SqlName falls back to Name on the descriptor itself, before the
                    // parameters are built. For example, Name "Orders" with SqlName "" sends
                    // "Orders" for both and leaves SqlName set afterwards.
                    if (string.IsNullOrEmpty(descriptor.SqlName))
                    {
                        descriptor.SqlName = descriptor.Name;
                    }

                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = "[org].[spInsertTableDescriptor]";
                    command.Parameters.Add(command.CreateParameter("@currentUser"              , context.CurrentUserObjectId));
                    command.Parameters.Add(command.CreateParameter("@objectId"                 , descriptor.ObjectId));
                    command.Parameters.Add(command.CreateParameter("@name"                     , descriptor.Name));
                    command.Parameters.Add(command.CreateParameter("@sqlName"                  , descriptor.SqlName));
                    command.Parameters.Add(command.CreateParameter("@staticTitle"              , descriptor.StaticTitle));
                    command.Parameters.Add(command.CreateParameter("@titleExpression"          , descriptor.TitleExpression));
                    command.Parameters.Add(command.CreateParameter("@titleObjectId"            , descriptor.TitleObjectId));
                    command.Parameters.Add(command.CreateParameter("@comment"                  , descriptor.Comment));
                    command.Parameters.Add(command.CreateParameter("@multiTenancyOptions"      , descriptor.MultiTenancyOptions));
                    command.Parameters.Add(command.CreateParameter("@includeNewTenants"        , descriptor.IncludeNewTenants));
                    command.Parameters.Add(command.CreateParameter("@deletePermissionExpression", descriptor.DeletePermissionExpression));
                    command.Parameters.Add(command.CreateParameter("@filterExpression"         , descriptor.FilterExpression));
                    command.Parameters.Add(command.CreateParameter("@readPermissionListExpression", descriptor.ReadPermissionListExpression));
                    command.Parameters.Add(command.CreateParameter("@readUserListExpression"    , descriptor.ReadUserListExpression));
                    command.Parameters.Add(command.CreateParameter("@writePermissionListExpression", descriptor.WritePermissionListExpression));
                    command.Parameters.Add(command.CreateParameter("@writeUserListExpression"   , descriptor.WriteUserListExpression));
                    command.Parameters.Add(command.CreateParameter("@createPermissionObjectId"  , descriptor.CreatePermissionObjectId));
                    command.Parameters.Add(command.CreateParameter("@deletePermissionObjectId"  , descriptor.DeletePermissionObjectId));
                    command.Parameters.Add(command.CreateParameter("@readPermissionObjectId"    , descriptor.ReadPermissionObjectId));
                    command.Parameters.Add(command.CreateParameter("@updatePermissionObjectId"  , descriptor.UpdatePermissionObjectId));
                    command.Parameters.Add(command.CreateParameter("@groupingFieldObjectId"     , descriptor.GroupingFieldObjectId));
                    command.Parameters.Add(command.CreateParameter("@subjectFieldObjectId"      , descriptor.SubjectFieldObjectId));
                    // InputOutput lets the procedure receive the current UniqueId and hand back
                    // the id it stored.
                    command.Parameters.Add(command.CreateParameter("@uniqueId"                  , descriptor.UniqueId, ParameterDirection.InputOutput));

                    if (closeOnExit)
                    {
                        await context.Database.OpenConnectionAsync();
                        await context.Database.BeginTransactionAsync();
                    }

                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();

                    await command.ExecuteNonQueryAsync();

                    // Read back after execution: a returned 42 becomes UniqueId 42, and a null
                    // value becomes -1. This happens before the child saves below, which run
                    // afterwards on the same connection.
                    descriptor.UniqueId = command.Parameters["@uniqueId"].Value?.To<int>() ?? -1;

                    if (descriptor.HasTitleTranslations)
                    {
                        await descriptor.TitleTranslations.SaveAsync(context);
                    }

                    if (descriptor.HasFieldDescriptors)
                    {
                        // Fields and indexes go through collection-level SaveAsync calls on this
                        // context, so they share this call's connection and any current
                        // transaction.
                        await descriptor.FieldDescriptorInstances.SaveAsync(context, false);
                    }

                    if (descriptor.HasIndexDescriptors)
                    {
                        await descriptor.IndexDescriptorInstances.SaveAsync(context, false);
                    }

                    if (descriptor.HasDetailRelationDescriptors || descriptor.HasMasterRelationDescriptors)
                    {
                        // Detail and master relations are merged with Union, which drops
                        // duplicates by equality, so a relation found in both lists is saved once;
                        // the table's ObjectId is passed alongside.
                        await descriptor.DetailRelationDescriptorInstances.Union(descriptor.MasterRelationDescriptorInstances).ToList().SaveAsync(descriptor.ObjectId, context);
                    }

                    if (descriptor.HasProperties)
                    {
                        await descriptor.PropertyGroupInstance.SaveAsync(context);
                    }

                    // Reached only when every save above succeeded; if any of them throws, the
                    // descriptor keeps its modified state.
                    descriptor.ClearIsModified();

                    if (context.Database.CurrentTransaction != null && closeOnExit)
                    {
                        await context.Database.CurrentTransaction.CommitAsync();
                    }
                }
            }

            catch (Exception)
            {
                // Like DropAsync, this rolls back only a transaction this method began, before
                // rethrowing.
                if (context.Database.CurrentTransaction != null && closeOnExit)
                {
                    await context.Database.CurrentTransaction.RollbackAsync();
                }

                throw;
            }

            finally
            {
                // As in DropAsync, only a connection opened by this call is closed.
                if (closeOnExit)
                {
                    await context.Database.CloseConnectionAsync();
                }
            }
        }
    }
}
