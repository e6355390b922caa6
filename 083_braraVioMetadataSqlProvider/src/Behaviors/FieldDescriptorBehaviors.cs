/*
 * Deletes and saves field descriptor rows in the metadata database by running ADO.NET commands on
 * the connection behind the Entity Framework context. The single-item methods follow the same
 * connection rule. When the connection is closed on entry they open it, begin, commit or roll back
 * a transaction, and close it. When it is already open they only join the current transaction, if
 * any. The collection SaveAsync opens the connection first and then saves every descriptor inside
 * one transaction, so each single-item save finds the connection open and neither commits nor
 * closes. Around those saves, it shifts the table's existing positions out of the way and
 * afterwards deletes the rows that were not rewritten.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Data.Common;
using System.Threading.Tasks;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage;
using TB.ComponentModel;
using braraVio.Data.SqlProvider;
using braraVio.Data.SqlProvider.Extensions;
using braraVio.Common.Diagnostics;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Shared;
using braraVio.Metadata.Shared.Behaviors;

namespace braraVio.Metadata.SqlProvider.Behaviors
{
    public static class FieldDescriptorBehaviors
    {
        public static async Task DropAsync(this IFieldDescriptor descriptor, MetadataDataContext context)
        {
            await DropAsync(Guard.ArgumentIsOfType<FieldDescriptor>(descriptor), context);
        }

        public static async Task DropAsync(this FieldDescriptor descriptor, MetadataDataContext context)
        {
            Guard.ArgumentNotNull(context, nameof(context));
            // True only when this call must open the connection; it then also owns the transaction
            // and the closing.
            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;
            try
            {
                using (var command = context.Database.GetDbConnection().CreateCommand())
                {
                    command.CommandType = CommandType.Text;
                    command.CommandText = "DELETE FROM [org].[FieldDescriptors] WHERE [ObjectId] = @objectId";
                    command.Parameters.Add(command.CreateParameter("@objectId", descriptor.ObjectId));

                    if (closeOnExit)
                    {
                        await context.Database.OpenConnectionAsync();
                        await context.Database.BeginTransactionAsync();
                    }
                    // Joins the transaction begun above or the caller's current one; with an open
                    // connection and no transaction the delete runs without one.
                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                    await command.ExecuteNonQueryAsync();
                    if ((context.Database.CurrentTransaction != null) && closeOnExit)
                        await context.Database.CurrentTransaction.CommitAsync();
                }
            }
            catch (Exception e)
            {
                if ((context.Database.CurrentTransaction != null) && closeOnExit)
                    await context.Database.CurrentTransaction.RollbackAsync();
                // Logged after any rollback and then rethrown, so the caller still receives the
                // original exception.
                typeof(FieldDescriptorBehaviors).Logger().Error(e, $"FAILED dropping {descriptor.GetType().Name}: {descriptor.ObjectId}|{descriptor.Name}");
                throw;
            }
            finally
            {
                // Closes only a connection this method opened, whether or not the delete
                // succeeded.
                if (closeOnExit)
                    await context.Database.CloseConnectionAsync();
            }
        }

        public static async Task SaveAsync(this IFieldDescriptor descriptor, MetadataDataContext context)
        {
            await SaveAsync(Guard.ArgumentIsOfType<FieldDescriptor>(descriptor), context);
        }

        public static async Task SaveAsync(this FieldDescriptor descriptor, MetadataDataContext context)
        {
            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;
            try
            {
                using (var command = context.Database.GetDbConnection().CreateCommand())
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = "[org].[spInsertFieldDescriptor]";

                    // A null or empty SqlName is replaced by Name on the descriptor itself, before
                    // any database work, so the caller's object keeps the defaulted value even if
                    // the save later fails.
                    if (string.IsNullOrEmpty(descriptor.SqlName))
                    {
                        descriptor.SqlName = descriptor.Name;
                    }

                    command.Parameters.Add(command.CreateParameter("@currentUser", context.CurrentUserObjectId));
                    command.Parameters.Add(command.CreateParameter("@objectId", descriptor.ObjectId));
                    command.Parameters.Add(command.CreateParameter("@name", descriptor.Name));
                    command.Parameters.Add(command.CreateParameter("@sqlName", descriptor.SqlName));
                    command.Parameters.Add(command.CreateParameter("@tableObjectId", descriptor.TableObjectId));
                    command.Parameters.Add(command.CreateParameter("@lookupObjectId", descriptor.LookupObjectId));
                    command.Parameters.Add(command.CreateParameter("@comment", descriptor.Comment));
                    command.Parameters.Add(command.CreateParameter("@isDocument", descriptor.IsDocument));
                    command.Parameters.Add(command.CreateParameter("@defaultValueExpression", descriptor.DefaultValueExpression));
                    command.Parameters.Add(command.CreateParameter("@saveCheckErrorMessageExpression", descriptor.SaveCheckErrorMessageExpression));
                    command.Parameters.Add(command.CreateParameter("@saveCheckExpression", descriptor.SaveCheckExpression));
                    command.Parameters.Add(command.CreateParameter("@saveValueExpression", descriptor.SaveValueExpression));
                    command.Parameters.Add(command.CreateParameter("@stringLength", descriptor.StringLength));
                    command.Parameters.Add(command.CreateParameter("@valueType", descriptor.ValueType));
                    command.Parameters.Add(command.CreateParameter("@isNoInput", descriptor.IsNoInput));
                    command.Parameters.Add(command.CreateParameter("@isNoUpdate", descriptor.IsNoUpdate));
                    command.Parameters.Add(command.CreateParameter("@readPermissionObjectId", descriptor.ReadPermissionObjectId));
                    command.Parameters.Add(command.CreateParameter("@updatePermissionObjectId", descriptor.UpdatePermissionObjectId));
                    command.Parameters.Add(command.CreateParameter("@position", descriptor.Position));
                    // Sent with the current UniqueId and read back after execution as the stored
                    // procedure's output.
                    command.Parameters.Add(command.CreateParameter("@uniqueId", descriptor.UniqueId, ParameterDirection.InputOutput));

                    if (closeOnExit)
                    {
                        await context.Database.OpenConnectionAsync();
                        await context.Database.BeginTransactionAsync();
                    }

                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                    await command.ExecuteNonQueryAsync();
                    // A null output becomes -1; any other value is converted with To<int>() and
                    // stored on the descriptor.
                    descriptor.UniqueId = command.Parameters["@uniqueId"].Value?.To<int>() ?? -1;
                    // The property group is saved before the commit, with this call's connection
                    // and any transaction it began still open, so a failure there rolls back the
                    // descriptor row as well when this method owns the transaction.
                    if (descriptor.HasProperties)
                        await descriptor.PropertyGroupInstance.SaveAsync(context);
                    // Reached only after the row and any property group saved without error; an
                    // exception skips it and leaves the descriptor's modified state unchanged.
                    descriptor.ClearIsModified();

                    if ((context.Database.CurrentTransaction != null) && closeOnExit)
                        await context.Database.CurrentTransaction.CommitAsync();
                }
            }
            catch (Exception)
            {
                // Rolls back only a transaction this method began; one the caller started on an
                // open connection is left to the caller.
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

        /// <summary>
        /// Rewrites the stored field list of one table to match descriptors, optionally renumbering
        /// positions first, all within one transaction when this call opens the connection.
        /// </summary>
        public static async Task SaveAsync(this IEnumerable<FieldDescriptor> descriptors, MetadataDataContext context, bool reOrder = false)
        {
            Guard.ArgumentNotNull(descriptors, nameof(descriptors));

            // An empty list returns before the connection is touched, so nothing is shifted or
            // deleted.
            if (!descriptors.Any())
                return;

            // Renumbers positions densely from zero in the current Position order; for example
            // positions 5, 2 and 9 become 1, 0 and 2.
            if (reOrder)
            {
                var position = 0;
                var objectIds = descriptors.OrderBy(f => f.Position).Select(s => s.ObjectId).ToList();
                foreach (var objectId in objectIds)
                {
                    var descriptor = await descriptors.FindAsync(objectId);
                    // Ids for which FindAsync returns null are skipped and do not use up a
                    // position.
                    if (descriptor != null)
                        descriptor.Position = position++;
                }
            }
            // The table is taken from the first descriptor only; every descriptor is counted and
            // saved against that table's rows.
            var tableObjectId = descriptors.First().TableObjectId;
            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;
            try
            {
                using (var command = context.Database.GetDbConnection().CreateCommand())
                {
                    command.CommandType = CommandType.Text;
                    command.CommandText = "SELECT COUNT(*) FROM [org].[FieldDescriptors] WHERE [TableObjectId] = @tableObjectId";
                    command.Parameters.Add(command.CreateParameter("@tableObjectId", tableObjectId));
                    if (closeOnExit)
                    {
                        await context.Database.OpenConnectionAsync();
                        await context.Database.BeginTransactionAsync();
                    }
                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                    // offset is the larger of the stored row count and the list size; with 3
                    // stored rows and 2 descriptors it is 3.
                    var offset = Math.Max((await command.ExecuteScalarAsync()).To<int>(), descriptors.Count());
                    //
                    // Move all the positions down the list to avoid conflicts with the Unique Key (TableObjectId, Name)
                    //
                    command.CommandText = "UPDATE [org].[FieldDescriptors] SET [Position] = [Position] + @offset WHERE [TableObjectId] = @tableObjectId";
                    command.Parameters.Clear();
                    command.Parameters.Add(command.CreateParameter("@tableObjectId", tableObjectId));
                    // Shifting by offset + 1 puts every stored row with a non-negative Position
                    // above offset; in the example, positions 0, 1 and 2 move to 4, 5 and 6.
                    command.Parameters.Add(command.CreateParameter("@offset", offset + 1));
                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                    await command.ExecuteNonQueryAsync();

                    // Each save sees the connection already open, so it joins this transaction and
                    // neither commits nor closes the connection.
                    foreach (var descriptor in descriptors)
                    {
                        await descriptor.SaveAsync(context);
                    }
                    //
                    // Cleanup the descriptors that are not in our descriptor list
                    //
                    command.CommandText = "DELETE FROM [org].[FieldDescriptors] WHERE [TableObjectId] = @tableObjectId AND [Position] > @offset";
                    command.Parameters.Clear();
                    command.Parameters.Add(command.CreateParameter("@tableObjectId", tableObjectId));
                    // Cleared and re-added because the command object is reused for each
                    // statement; the transaction is assigned again for the same reason.
                    command.Parameters.Add(command.CreateParameter("@offset", offset));
                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                    await command.ExecuteNonQueryAsync();
                    // Commits the shift, every save and the cleanup together, only when this
                    // method began the transaction.
                    if (closeOnExit && (context.Database.CurrentTransaction != null))
                        await context.Database.CurrentTransaction.CommitAsync();
                }
            }
            catch
            {
                // Any failure in the count, shift, saves or cleanup rolls back all of them when
                // this method owns the transaction, then rethrows.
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
