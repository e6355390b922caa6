/*
 * Deletes and upserts sum expression records through raw ADO.NET commands on the connection of a
 * MetadataDataContext, and logs failed deletes. Both concrete methods follow the same ownership
 * rule. If the connection is closed on entry, the method opens it, begins a transaction, commits
 * on success, rolls back on failure and closes it in finally. If it is already open, the method
 * joins any current transaction and leaves commit, rollback and closing to the caller. The save
 * also writes optional title translations and property groups through the same context after the
 * main row, before any commit.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Threading.Tasks;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage;
using TB.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Data.SqlProvider;
using braraVio.Data.SqlProvider.Extensions;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Shared;

namespace braraVio.Metadata.SqlProvider.Behaviors
{
  public static class SumExpressionBehaviors
  {
    #region REMOVE

    /// <summary>
    /// Removes the database record of the current expression instance</summary>
    /// <param name="expression"></param>
    public static async Task DropAsync(this ISumExpression expression, MetadataDataContext context)
    {
      // The guard returns the concrete SumExpression, so the call goes to the overload below
      // instead of back to this one.
      await DropAsync(Guard.ArgumentIsOfType<SumExpression>(expression), context);
    }

    /// <summary>
    /// Removes the related SumExpressions record</summary>
    /// <param name="expression">the current class instance</param>
    public static async Task DropAsync(this SumExpression expression, MetadataDataContext context)
    {
      // Read once before any work; the catch and finally blocks rely on it to touch only a
      // connection and transaction this call created.
      bool CloseOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;

      try
      {
        using (var Command = context.Database.GetDbConnection().CreateCommand())
        {
          Command.CommandType = CommandType.Text;
          // Matches on ObjectId alone; an ObjectId with no row affects zero rows and raises no
          // error.
          Command.CommandText = $@"DELETE FROM [org].[SumExpressions] WHERE [ObjectId] = @objectId";
          Command.Parameters.Add(Command.CreateParameter("@objectId", expression.ObjectId));

          if (CloseOnExit)
          {
            // Opens the connection through the context, like the save methods.
            await context.Database.OpenConnectionAsync();
            await context.Database.BeginTransactionAsync();
          }

          // Null when an already open connection has no transaction, in which case the delete runs
          // without one.
          Command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
          await Command.ExecuteNonQueryAsync();

          if (context.Database.CurrentTransaction != null && CloseOnExit)
            await context.Database.CurrentTransaction.CommitAsync();
        }
      }
      catch (Exception ex)
      {
        // Like the save path, only a transaction this call started is rolled back, so a caller's
        // transaction is left for the caller to handle.
        if (context.Database.CurrentTransaction != null && CloseOnExit)
          await context.Database.CurrentTransaction.RollbackAsync();

        // Logged before the rethrow, so the failure is recorded even if a caller swallows the
        // exception; the message carries the runtime type name, ObjectId and Name.
        typeof(SumExpressionBehaviors).Logger().Error(ex, $"FAILED dropping {((object)expression).GetType().Name}: {expression.ObjectId}|{expression.Name}");

        throw;
      }
      finally
      {
        if (CloseOnExit)
          await context.Database.CloseConnectionAsync();
      }
    }

    #endregion

    #region UPSERT

    /// <summary>
    /// Sends a stored procedure request to save the database objects described by the current descriptor instance</summary>
    /// <param name="expression"></param>
    public static async Task SaveAsync(this ISumExpression expression, MetadataDataContext context)
    {
      await SaveAsync(Guard.ArgumentIsOfType<SumExpression>(expression), context);
    }

    /// <summary>
    /// Persists all outstanding changes onto the SQL database</summary>
    public static async Task SaveAsync(this SumExpression expression, MetadataDataContext context)
    {
      bool CloseOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;

      try
      {
        using (var Command = context.Database.GetDbConnection().CreateCommand())
        {
          Command.CommandType = CommandType.StoredProcedure;
          Command.CommandText = $@"[org].[spInsertSumExpression]";
          Command.Parameters.Add(Command.CreateParameter("@currentUser", context.CurrentUserObjectId));
          Command.Parameters.Add(Command.CreateParameter("@objectId", expression.ObjectId));
          Command.Parameters.Add(Command.CreateParameter("@name", expression.Name));
          Command.Parameters.Add(Command.CreateParameter("@tableObjectId", expression.TableObjectId));
          Command.Parameters.Add(Command.CreateParameter("@expression", expression.Expression));
          Command.Parameters.Add(Command.CreateParameter("@groupByExpression", expression.GroupByExpression));
          Command.Parameters.Add(Command.CreateParameter("@condition", expression.ConditionExpression));
          Command.Parameters.Add(Command.CreateParameter("@options", expression.Options));
          Command.Parameters.Add(Command.CreateParameter("@staticTitle", expression.StaticTitle));
          Command.Parameters.Add(Command.CreateParameter("@titleExpression", expression.TitleExpression));
          Command.Parameters.Add(Command.CreateParameter("@titleObjectId", expression.TitleObjectId));
          Command.Parameters.Add(Command.CreateParameter("@comment", expression.Comment));
          // Sends the current UniqueId in and lets the procedure return the stored key, which is
          // read after execution.
          Command.Parameters.Add(Command.CreateParameter("@uniqueId", expression.UniqueId, ParameterDirection.InputOutput));

          if (CloseOnExit)
          {
            await context.Database.OpenConnectionAsync();
            await context.Database.BeginTransactionAsync();
          }
          
          Command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
          await Command.ExecuteNonQueryAsync();
          // A null output value becomes -1.
          expression.UniqueId = Command.Parameters["@uniqueId"].Value?.To<int>() ?? -1;

          //Handle Optional Nested Objects
          if (expression.HasTitleTranslations)
            await expression.TitleTranslations.SaveAsync((SharedDataContext)context);

          if (expression.HasProperties)
            await expression.PropertyGroupInstance.SaveAsync((SharedDataContext)context);
          
          // With CloseOnExit false nothing is committed here; a caller that began its own
          // transaction must commit it after this returns.
          if (context.Database.CurrentTransaction != null && CloseOnExit)
            await context.Database.CurrentTransaction.CommitAsync();
        }
      }
      catch (Exception)
      {
        // Rolls back only a transaction this method began, then rethrows without logging.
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
  }
}
