/*
 * Deletes and saves security references over the EF Core context's raw connection. Each method
 * owns the connection and a transaction only when the connection was closed on entry; otherwise it
 * runs inside the caller's transaction. Unlike the license-user methods, both methods here rethrow
 * after rolling back and logging. SaveAsync builds SqlParameter objects directly, so it needs a
 * SQL Server connection, and it copies the generated id back only into a reference that has none
 * yet.
 */
namespace braraVio.Licensing.SqlProvider.Behaviors
{
    using System;
    using System.Data;
    using System.Data.Common;
    using System.Threading.Tasks;

    using Microsoft.Data.SqlClient;
    using Microsoft.EntityFrameworkCore;
    using Microsoft.EntityFrameworkCore.Storage;

    using braraVio.Common.Diagnostics;
    using braraVio.Data.SqlProvider;
    using braraVio.Data.SqlProvider.Extensions;
    using braraVio.Licensing.Shared;

    /// <summary>
    /// Defines the SecurityReferenceBehavior type.
    /// </summary>
    public static class SecurityReferenceBehavior
    {
        /// <summary>
        /// remove
        /// </summary>
        /// <param name="reference">The reference instance to work on</param>
        /// <param name="context">Provide underlying data</param>
        public static async Task DropAsync(this SecurityReference reference, LicensingDataContext context) => await DropAsync(reference.ObjectId, context);

        /// <summary>
        /// remove
        /// </summary>
        /// <param name="referenceInstanceId">The objectId of the instance to work on</param>
        /// <param name="context">Provide underlying data</param>
        public static async Task DropAsync(Guid referenceInstanceId, LicensingDataContext context)
        {
            // The SecurityReference overload reaches this method with the reference's ObjectId.
            // The context is checked here because every path below dereferences it.
            context.ArgumentNotNull(nameof(context));

            // A closed connection on entry means this method opens it, begins and commits its own
            // transaction, and closes it again afterwards.
            bool closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;

            try
            {
                using (DbCommand command = context.Database.GetDbConnection().CreateCommand())
                {
                    command.CommandType = CommandType.Text;
                    // Deletes by ObjectId alone; an id that has no row deletes nothing and raises
                    // no error.
                    command.CommandText = $"DELETE FROM [org].[SecurityContext] WHERE [ObjectId] = @p0";

                    command.Parameters.Add(command.CreateParameter("@p0", referenceInstanceId));

                    if (closeOnExit)
                    {
                        await context.Database.OpenConnectionAsync().ConfigureAwait(true);
                        await context.Database.BeginTransactionAsync().ConfigureAwait(true);
                    }

                    // The command has to be enlisted in the context's current transaction
                    // explicitly. The value is null when the caller's open connection has no
                    // transaction.
                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();

                    await command.ExecuteNonQueryAsync().ConfigureAwait(true);

                    if (closeOnExit && context.Database.CurrentTransaction != null)
                    {
                        await context.Database.CurrentTransaction.CommitAsync().ConfigureAwait(true);
                    }
                }
            }
            catch (Exception ex)
            {
                // Rolls back only a transaction this method began, then logs and rethrows, so the
                // caller sees the failure.
                if (context.Database.CurrentTransaction != null && closeOnExit)
                {
                    await context.Database.CurrentTransaction.RollbackAsync().ConfigureAwait(true);
                }

                typeof(SecurityReferenceBehavior).Logger().Error(ex);
                throw;
            }
            finally
            {
                if (closeOnExit)
                {
                    await context.Database.CloseConnectionAsync().ConfigureAwait(true);
                }
            }
        }

        /// <summary>
        /// persist
        /// </summary>
        /// <param name="reference">Instance to work on</param>
        /// <param name="context">Provide underlying data</param>
        /// <param name="throwOnDuplicate">Optionally fail if the record already exists in the Licensing database</param>
        public static async Task SaveAsync(this SecurityReference reference, LicensingDataContext context, bool throwOnDuplicate = false)
        {
            // Both arguments are checked before the connection is inspected, so a null argument
            // fails before any database work starts.
            reference.ArgumentNotNull(nameof(reference));
            context.ArgumentNotNull(nameof(context));

            bool closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;

            try
            {
                using (DbCommand command = context.Database.GetDbConnection().CreateCommand())
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = "[org].[spInsertSecurityReference]";

                    // SqlParameter instances tie this command to a SQL Server connection, unlike
                    // the provider-neutral CreateParameter used in the other methods.
                    command.Parameters.Add(new SqlParameter("@currentUser", context.CurrentUserObjectId));
                    command.Parameters.Add(new SqlParameter("@objectId", reference.ObjectId));
                    command.Parameters.Add(new SqlParameter("@title", reference.Title));
                    command.Parameters.Add(new SqlParameter("@moduleName", reference.ModuleName));
                    command.Parameters.Add(new SqlParameter("@connectionString", reference.ConnectionString));
                    // This flag only passes the caller's choice through; how a duplicate is
                    // detected and reported is left to the stored procedure.
                    command.Parameters.Add(new SqlParameter("@throwOnDuplicate", throwOnDuplicate));
                    // The parameter is typed Int and set to InputOutput so the procedure can both
                    // receive the current id and return the stored row's id.
                    command.Parameters.Add(new SqlParameter("@uniqueId", SqlDbType.Int) { Direction = ParameterDirection.InputOutput, Value = reference.UniqueId });

                    if (closeOnExit)
                    {
                        await context.Database.OpenConnectionAsync().ConfigureAwait(true);
                        await context.Database.BeginTransactionAsync().ConfigureAwait(true);
                    }

                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();

                    await command.ExecuteNonQueryAsync().ConfigureAwait(true);

                    // An id already above zero is never overwritten, and a non-int output such as
                    // DBNull is ignored. For example, UniqueId 0 with an output of 17 becomes 17,
                    // while UniqueId 5 stays 5 whatever comes back.
                    if (reference.UniqueId <= 0 && command.Parameters["@uniqueId"].Value is int i)
                    {
                        reference.UniqueId = i;
                    }

                    // Only a transaction this method began is committed here.
                    if (closeOnExit && context.Database.CurrentTransaction != null)
                    {
                        await context.Database.CurrentTransaction.CommitAsync().ConfigureAwait(true);
                    }
                }
            }
            catch (Exception ex)
            {
                // Failures are handled the same way as in DropAsync: an owned transaction is
                // rolled back, the error is logged, and the exception is rethrown.
                if (context.Database.CurrentTransaction != null && closeOnExit)
                {
                    await context.Database.CurrentTransaction.RollbackAsync().ConfigureAwait(true);
                }

                typeof(SecurityReferenceBehavior).Logger().Error(ex);
                throw;
            }
            finally
            {
                // Closes only a connection that this method opened, whether the save succeeded or
                // failed.
                if (closeOnExit)
                {
                    await context.Database.CloseConnectionAsync().ConfigureAwait(true);
                }
            }
        }
    }
}
