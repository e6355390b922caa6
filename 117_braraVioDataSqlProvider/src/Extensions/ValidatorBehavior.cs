/*
 * Deletes and persists data validators by running ADO.NET commands on the EF Core context's own
 * connection. DropAsync removes a validator's row by ObjectId. It opens the connection and begins
 * a transaction only when the connection was not already open, and in that case it also commits or
 * rolls back and closes it. SaveAsync calls a stored procedure with every validator field and
 * copies the returned unique id onto the validator. It then clears the validator's IsModified
 * property through reflection. SaveAsync never opens a connection or begins a transaction, so the
 * caller must supply an open connection. Both methods log a failure and then rethrow it.
 */
using System;
using System.Data;
using System.Threading.Tasks;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage;
using Microsoft.Data.SqlClient;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Validation;
using braraVio.Data.Shared.Validation;
using static TB.ComponentModel.ObjectExtension;
using static braraVio.Common.Diagnostics.Guard;
using static braraVio.Common.Diagnostics.LoggerExtensions;

namespace braraVio.Data.SqlProvider.Extensions;

public static class ValidatorBehavior
{
    public static async Task DropAsync(this IDataValidator descriptor, SharedDataContext context)
    {
        await DropAsync(descriptor.ArgumentIsOfType<DataValidator>(), context);
    }
    public static async Task DropAsync(this DataValidator descriptor,
        SharedDataContext context)
    {
        // True when this call must open the connection itself; the catch and finally blocks use it
        // to decide on rollback and close.
        var closeOnExit = context.Database.GetDbConnection()?.State != ConnectionState.Open;
        try
        {
            using var command = context.Database.GetDbConnection().CreateCommand();
            {
                command.CommandType = CommandType.Text;
                // The interpolated string has no placeholders, so the SQL text is constant and the
                // id travels only as @objectId.
                command.CommandText = $@"DELETE FROM [org].[Validators] WHERE [ObjectId] = @objectId";
                command.Parameters.Add(new SqlParameter("@objectId", descriptor.ObjectId));
                if (closeOnExit)
                {
                    await context.Database.OpenConnectionAsync();
                    await context.Database.BeginTransactionAsync();
                }
                // Set after opening, so a transaction begun just above is the one attached to the
                // command.
                command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                await command.ExecuteNonQueryAsync();
                if (context.Database.CurrentTransaction != null && closeOnExit)
                {
                    await context.Database.CurrentTransaction.CommitAsync();
                }
            }
        }
        catch (Exception exception)
        {
            if (context.Database.CurrentTransaction != null && closeOnExit)
            {
                await context.Database.CurrentTransaction.RollbackAsync();
            }
            // The log entry records the runtime type, ObjectId and Name; the bare throw that
            // follows keeps the original stack trace.
            typeof(ValidatorBehavior).Logger().Error(exception, $"FAILED dropping {descriptor.GetType().Name}: {descriptor.ObjectId}|{descriptor.Name}");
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
    public static async Task SaveAsync(this IDataValidator validator, SharedDataContext context)
    {
        // Both the validator and the context pass through ArgumentIsOfType before the concrete
        // overload runs.
        await SaveAsync(validator.ArgumentIsOfType<DataValidator>(), context.ArgumentIsOfType<SharedDataContext>());
    }
    public static async Task SaveAsync(this DataValidator validator,
        SharedDataContext context)
    {
        try
        {
            using var command = context.Database.GetDbConnection().CreateCommand();
            {
                command.CommandType = CommandType.StoredProcedure;
                command.CommandText = $"[org].[spInsertValidator]";
                // Takes the caller's current transaction, or null when there is none; the
                // connection must already be open, since nothing here opens it.
                command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                command.Parameters.Add(new SqlParameter("@currentUser", context.CurrentUserObjectId));
                command.Parameters.Add(new SqlParameter("@objectId", validator.ObjectId));
                // The runtime type name is stored, so each validator subclass is saved under its
                // own name.
                command.Parameters.Add(new SqlParameter("@discriminator", validator.GetType().Name));
                command.Parameters.Add(new SqlParameter("@referenceObjectId", validator.ReferenceObjectId));
                // Both enum values are sent as 16-bit integers.
                command.Parameters.Add(new SqlParameter("@validationMode", (short) validator.ValidationMode));
                command.Parameters.Add(new SqlParameter("@validationType", (short) validator.ValidationType));
                command.Parameters.Add(new SqlParameter("@errorMessage", validator.ErrorMessage));
                command.Parameters.Add(new SqlParameter("@maxFloat", validator.MaxFloat));
                command.Parameters.Add(new SqlParameter("@minFloat", validator.MinFloat));
                command.Parameters.Add(new SqlParameter("@maxNumeric", validator.MaxNumeric));
                command.Parameters.Add(new SqlParameter("@minNumeric", validator.MinNumeric));
                command.Parameters.Add(new SqlParameter("@pattern", validator.Pattern));
                // An output-only integer that the procedure fills with the row's unique id.
                var parameter = new SqlParameter("@uniqueId", SqlDbType.Int)
                               {
                                   Direction = ParameterDirection.Output
                               };
                command.Parameters.Add(parameter);
                await command.ExecuteNonQueryAsync();
                // The output value goes through To<int> so that the provider's returned type is
                // converted to int.
                if (parameter.Value != null)
                {
                    validator.UniqueId = parameter.Value.To<int>();
                }
            }
            // Looks up a public property named IsModified on the runtime type and does nothing
            // when none exists. It runs only after a successful execution, so a failed save keeps
            // the flag. A read-only property would make SetValue throw into the catch below.
            var isModified = validator.GetType().GetProperty("IsModified");
            isModified?.SetValue(validator, false);
        }
        catch (Exception exception)
        {
            // No transaction is begun here, so the caller's one is left to the caller.
            typeof(DataValidator).Logger().Error(exception, $"FAILED saving the Validator '{validator.ObjectId.ToStringWithoutBraces().ToUpperInvariant()}'");
            throw;
        }
    }
}
