/*
 * Extension methods that load a translation group's Translations collection through EF Core,
 * either blocking or awaited, and save all of its translations in one stored-procedure call that
 * passes them as a table-valued parameter. SaveAsync checks whether the context's connection is
 * already open before it does any work. If the connection was closed, the method opens it, begins
 * a transaction, commits it, and closes the connection afterwards. If the connection was open, the
 * method runs inside whatever transaction the caller has current and leaves opening, committing
 * and closing to the caller.
 */
using System;
using System.Data;
using System.Threading.Tasks;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage;
using Microsoft.Data.SqlClient;
using braraVio.Data.Contracts;
using braraVio.Data.Shared;
using static braraVio.Common.Diagnostics.Guard;

namespace braraVio.Data.SqlProvider.Extensions;

public static class TranslationGroupBehavior
{
    /// <summary>
    /// Fills group.Translations from the database through the context's entry for the group;
    /// LoadAsync is the awaitable form of the same call.
    /// </summary>
    public static void Load<TContext>(this TranslationGroup group, TContext context) where TContext : DbContext
    {
        context.Entry(group).Collection<ITranslation>(t => t.Translations).Load();
    }
    public static async Task LoadAsync<TContext>(this TranslationGroup group, TContext context) where TContext : DbContext
    {
        await context.Entry(group).Collection<ITranslation>(t => t.Translations).LoadAsync();
    }
    /// <summary>
    /// Passes the group through ArgumentIsOfType as a TranslationGroup and forwards it to the
    /// concrete overload below.
    /// </summary>
    public static async Task SaveAsync(this ITranslationGroup group, SharedDataContext context)
    {
        await SaveAsync(group.ArgumentIsOfType<TranslationGroup>(), context);
    }
    public static async Task SaveAsync(this TranslationGroup group,
        SharedDataContext context)
    {
        group.ArgumentNotNull(nameof(group));
        context.ArgumentNotNull(nameof(context));
        // Computed before the try so the catch and finally blocks can tell whether this call owns
        // the connection and transaction.
        var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;
        try
        {
            // The DataTable's columns are filled by position 0 to 3, so their order and types must
            // match the table type the procedure expects for @values. For example, a group with
            // three translations yields three rows, and an empty group yields a table with no
            // rows.
            var values = new DataTable();
            values.Columns.Add("ReferenceObjectId", typeof(Guid));
            values.Columns.Add("Culture", typeof(string));
            values.Columns.Add("IsoLanguage", typeof(string));
            values.Columns.Add("Value", typeof(string));
            foreach (var translation in group.Translations)
            {
                var row = values.NewRow();
                row[0] = translation.ReferenceObjectId;
                row[1] = translation.Culture;
                row[2] = translation.IsoLanguage;
                row[3] = translation.Value;
                values.Rows.Add(row);
            }
            using var command = context.Database.GetDbConnection().CreateCommand();
            {
                command.CommandType = CommandType.StoredProcedure;
                command.CommandText = "[org].[spInsertTranslationGroup]";
                command.Parameters.Add(DataContextBehaviors.CreateParameter(command, "@currentUser", context.CurrentUserObjectId));
                command.Parameters.Add(DataContextBehaviors.CreateParameter(command, "@deleteIfEmpty", true));
                // Structured sends the DataTable as a table-valued parameter; because it is a
                // SqlParameter, the command comes from a SQL Server connection.
                var parameter = new SqlParameter("@values", values)
                                {
                                    SqlDbType = SqlDbType.Structured
                                };
                command.Parameters.Add(parameter);
                if (closeOnExit)
                {
                    await context.Database.OpenConnectionAsync();
                    await context.Database.BeginTransactionAsync();
                }
                // Assigned after the open-and-begin step so that a transaction just begun here is
                // attached. On a caller's open connection, this takes the caller's transaction, or
                // null if there is none.
                command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                await command.ExecuteNonQueryAsync();
                // Commits only a transaction this call began.
                if (closeOnExit && context.Database.CurrentTransaction != null)
                {
                    await context.Database.CurrentTransaction.CommitAsync();
                }
            }
        }
        catch
        {
            // Like the commit, rollback is limited to a transaction started here; a caller's
            // transaction is left to the caller.
            if (context.Database.CurrentTransaction != null && closeOnExit)
            {
                await context.Database.CurrentTransaction.RollbackAsync();
            }
            throw;
        }
        finally
        {
            // Closes only a connection this call opened; a connection that arrived open stays
            // open.
            if (closeOnExit)
            {
                await context.Database.CloseConnectionAsync();
            }
        }
    }
}
