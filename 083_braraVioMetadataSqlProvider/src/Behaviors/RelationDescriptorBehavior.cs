/*
 * Persists relation descriptors through raw ADO.NET commands on the connection of a
 * MetadataDataContext, and checks that a descriptor names both sides of a relation. A save method
 * that finds the connection closed opens it, begins a transaction, commits or rolls back, and
 * closes it again. If the connection is already open, the method joins whatever transaction the
 * context holds and leaves commit and closing to the caller. The batch save relies on this: it
 * opens the connection first, so every per-descriptor save it calls joins its one transaction.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Threading.Tasks;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage;
using TB.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts;
using braraVio.Data.Shared;
using braraVio.Data.SqlProvider;
using braraVio.Data.SqlProvider.Extensions;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Shared;

namespace braraVio.Metadata.SqlProvider.Behaviors
{
    public static class RelationDescriptorBehavior
    {

    #region Persistence

    public static async Task SaveAsync(this IRelationDescriptor descriptor, MetadataDataContext context)
    {
      // The guard returns the concrete RelationDescriptor, so the call binds to the overload below
      // instead of recursing into this one.
      await SaveAsync(Guard.ArgumentIsOfType<RelationDescriptor>(descriptor), context);
    }

    public static async Task SaveAsync(this RelationDescriptor descriptor, MetadataDataContext context)
    {
      // Read once before any work; the catch and finally blocks use it so they touch only a
      // connection and transaction this call created.
      bool CloseOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;

      try
      {
        using (var Command = context.Database.GetDbConnection().CreateCommand())
        {
          Command.CommandType = CommandType.StoredProcedure;
          Command.CommandText = $"[org].[spInsertRelationDescriptor]";
          Command.Parameters.Add(Command.CreateParameter("@currentUser", context.CurrentUserObjectId));
          Command.Parameters.Add(Command.CreateParameter("@objectId", descriptor.ObjectId));
          Command.Parameters.Add(Command.CreateParameter("@masterTableObjectId", descriptor.MasterTableObjectId));
          Command.Parameters.Add(Command.CreateParameter("@masterIndexObjectId", descriptor.MasterIndexObjectId));
          Command.Parameters.Add(Command.CreateParameter("@detailTableObjectId", descriptor.DetailTableObjectId));
          Command.Parameters.Add(Command.CreateParameter("@detailIndexObjectId", descriptor.DetailIndexObjectId));
          Command.Parameters.Add(Command.CreateParameter("@isPrimary", descriptor.IsPrimary));
          Command.Parameters.Add(Command.CreateParameter("@comment", descriptor.Comment));
          Command.Parameters.Add(Command.CreateParameter("@staticTitle", descriptor.StaticTitle));
          Command.Parameters.Add(Command.CreateParameter("@titleExpression", descriptor.TitleExpression));
          // InputOutput so the procedure can return the stored row's key, which is read back after
          // execution.
          Command.Parameters.Add(Command.CreateParameter("@uniqueId", descriptor.UniqueId, ParameterDirection.InputOutput));

          if (CloseOnExit)
          {
            await context.Database.OpenConnectionAsync();
            await context.Database.BeginTransactionAsync();
          }

          // If the caller opened the connection without a transaction, this is null and the
          // command runs without one.
          Command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
          await Command.ExecuteNonQueryAsync();
          // A null output value becomes -1.
          descriptor.UniqueId = Command.Parameters["@uniqueId"].Value?.To<int>() ?? -1;
          // Cleared only after the insert succeeded; an exception leaves the flag set.
          descriptor.IsModified = false;

          //Handle Optional Nested Objects
          if (descriptor.HasProperties)
            await descriptor.PropertyGroupInstance.SaveAsync((SharedDataContext)context);

          // Commits after the nested property group save, so an owned transaction covers the
          // descriptor and its properties together.
          if (context.Database.CurrentTransaction != null && CloseOnExit)
            await context.Database.CurrentTransaction.CommitAsync();
        }
      }
      catch (Exception)
      {
        // Only a transaction this method began is rolled back; an outer unit of work is left to
        // the caller.
        if (context.Database.CurrentTransaction != null && CloseOnExit)
          await context.Database.CurrentTransaction.RollbackAsync();

        throw;
      }
      finally
      {
        if (CloseOnExit)
          await context.Database.CloseConnectionAsync();
      }
    }

    //Save multiple
    public static async Task SaveAsync(this IEnumerable<RelationDescriptor> descriptors, Guid tableObjectId, MetadataDataContext context)
    {
      Guard.ArgumentNotNull(descriptors, nameof(descriptors));

      // An empty sequence returns before the delete, so the table's existing relation rows are
      // kept.
      if (!descriptors.Any())
        return;

      bool CloseOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;

      try
      {
        using (var Command = context.Database.GetDbConnection().CreateCommand())
        {
          Command.CommandType = CommandType.Text;
          // Removes every relation that has the table on either side, and the loop then re-inserts
          // the given set, so the call replaces rather than merges.
          Command.CommandText = $@"DELETE FROM [org].[RelationDescriptors] WHERE [MasterTableObjectId] = @p0 OR [DetailTableObjectId] = @p0";
          Command.Parameters.Add(Command.CreateParameter("@p0", tableObjectId));

          if (CloseOnExit)
          {
            await context.Database.OpenConnectionAsync();
            await context.Database.BeginTransactionAsync();
          }
            

          Command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
          await Command.ExecuteNonQueryAsync();

          foreach (var Descriptor in descriptors)
          {
            // The connection is already open here, so each nested call sees CloseOnExit false and
            // neither commits nor closes. For example, three descriptors on a closed connection
            // run under one transaction, and a failure on the third rolls back the delete and all
            // inserts.
            await SaveAsync(Descriptor, context);
          }

          if (CloseOnExit && context.Database.CurrentTransaction != null)
          await context.Database.CurrentTransaction.CommitAsync();
        }
      }
      catch
      {
        if (context.Database.CurrentTransaction != null && CloseOnExit)
          await context.Database.CurrentTransaction.RollbackAsync();

        throw;
      }
      finally
      {
        if (CloseOnExit)
          await context.Database.CloseConnectionAsync();
      }
    }

    #endregion

    #region Validation

    public static bool Validate(this RelationDescriptor relationDescriptor)
    {
      // Returns true only when all four table and index ids differ from Guid.Empty; it does not
      // check that they exist.
      return relationDescriptor.MasterTableObjectId != Guid.Empty
        && relationDescriptor.MasterIndexObjectId != Guid.Empty
        && relationDescriptor.DetailTableObjectId != Guid.Empty
        && relationDescriptor.DetailIndexObjectId != Guid.Empty;
    }

    #endregion

  }
}
