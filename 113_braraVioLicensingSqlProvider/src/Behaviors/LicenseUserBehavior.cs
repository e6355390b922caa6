/*
 * Removes and persists license-user assignments on the EF Core context's raw ADO.NET connection.
 * DropAsync issues a parameterised DELETE keyed on user, security instance and license, while
 * SaveAsync calls a stored procedure and reads the row id back. Each method opens the connection
 * and runs its own transaction only when the connection was closed on entry; otherwise it joins
 * whatever transaction the caller holds. Database errors inside either try block are logged and
 * not rethrown, so a caller cannot rely on an exception to learn that the work failed.
 */
namespace braraVio.Licensing.SqlProvider.Behaviors
{
    using System;
    using System.Data;
    using System.Data.Common;
    using System.Globalization;
    using System.Threading.Tasks;

    using Microsoft.EntityFrameworkCore;
    using Microsoft.EntityFrameworkCore.Storage;

    using braraVio.Common.Diagnostics;
    using braraVio.Data.Shared;
    using braraVio.Data.SqlProvider;
    using braraVio.Data.SqlProvider.Extensions;
    using braraVio.Licensing.Contracts;
    using braraVio.Licensing.Shared;

    using TB.ComponentModel;

    /// <summary>
    /// Defines the LicenseUserBehavior type.
    /// </summary>
    public static class LicenseUserBehavior
    {
        /// <summary>
        /// remove
        /// </summary>
        /// <param name="licenseUser">Instance to work on</param>
        /// <param name="context">Provide underlying data</param>
        public static async Task DropAsync(this ILicenseUser licenseUser, LicensingDataContext context) => await DropAsync(licenseUser.ArgumentIsOfType<LicenseUser>(), context).ConfigureAwait(true);

        /// <summary>
        /// remove
        /// </summary>
        /// <param name="licenseUser">Instance to work on</param>
        /// <param name="context">Provide underlying data</param>
        public static async Task DropAsync(this LicenseUser licenseUser, LicensingDataContext context)
        {
            // An open connection on entry means the caller owns it and any transaction on it, and
            // this method then neither opens, begins, commits nor closes.
            bool closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;

            try
            {
                using (var command = context.Database.GetDbConnection().CreateCommand())
                {
                    command.CommandType = CommandType.Text;
                    // All three ids must match, so only rows for that exact assignment are
                    // deleted. When no row matches, nothing is deleted and no error is raised.
                    command.CommandText = "DELETE FROM [org].[LicenseUsers] WHERE [UserObjectId] = @p0 AND [SecurityInstanceId] = @p1 AND [LicenseObjectId] = @p2";

                    command.Parameters.Add(command.CreateParameter("@p0", licenseUser.UserObjectId));
                    command.Parameters.Add(command.CreateParameter("@p1", licenseUser.SecurityInstanceId));
                    command.Parameters.Add(command.CreateParameter("@p2", licenseUser.LicenseObjectId));

                    if (closeOnExit)
                    {
                        await context.Database.OpenConnectionAsync().ConfigureAwait(true);
                        await context.Database.BeginTransactionAsync().ConfigureAwait(true);
                    }

                    // Assigns the context's transaction, or null when the caller's open connection
                    // has none. ADO.NET providers such as SqlClient refuse to run a command on a
                    // connection with a pending transaction unless it is set here.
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
                // Rolls back only a transaction this method began, then logs; the exception is not
                // rethrown, so callers see the delete complete even when it failed.
                if (context.Database.CurrentTransaction != null && closeOnExit)
                {
                    await context.Database.CurrentTransaction.RollbackAsync().ConfigureAwait(true);
                }

                typeof(LicenseUserBehavior).Logger().Error(ex);
            }
            finally
            {
                if (closeOnExit)
                {
                    // Puts the connection back into the closed state it had on entry, whether the
                    // delete succeeded or not.
                    await context.Database.CloseConnectionAsync().ConfigureAwait(true);
                }
            }
        }

        /// <summary>
        /// persist
        /// </summary>
        /// <param name="licenseUser">Instance to work on</param>
        /// <param name="context">Provide underlying data</param>
        public static async Task SaveAsync(this ILicenseUser licenseUser, LicensingDataContext context) => await SaveAsync(licenseUser.ArgumentIsOfType<LicenseUser>(), context).ConfigureAwait(true);

        /// <summary>
        /// persist
        /// </summary>
        /// <param name="licenseUser">Instance to work on</param>
        /// <param name="context">Provide underlying data</param>
        public static async Task SaveAsync(this LicenseUser licenseUser, LicensingDataContext context)
        {
            // This check sits outside the try block, so this exception does reach the caller,
            // unlike the database errors below. Guid.Empty means no user is set on the context.
            if (context.CurrentUserObjectId == Guid.Empty)
            {
                throw new UnauthorizedAccessException("LicensingDataContext requires a valid user to be logged in for this operation");
            }

            bool closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;

            try
            {
                using (var command = context.Database.GetDbConnection().CreateCommand())
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = "[org].[spInsertLicenseUser]";

                    command.Parameters.Add(command.CreateParameter("@currentUser", context.CurrentUserObjectId));
                    command.Parameters.Add(command.CreateParameter("@userObjectId", licenseUser.UserObjectId));
                    command.Parameters.Add(command.CreateParameter("@securityInstanceId", licenseUser.SecurityInstanceId));
                    command.Parameters.Add(command.CreateParameter("@licenseObjectId", licenseUser.LicenseObjectId));
                    // The enum is sent as its underlying int value.
                    command.Parameters.Add(command.CreateParameter("@licenseModel", (int)licenseUser.LicenseModel));
                    // InputOutput lets the procedure return the stored row's id through the same
                    // parameter that sent the current one.
                    var p = command.CreateParameter("@uniqueId", licenseUser.UniqueId);
                    p.Direction = ParameterDirection.InputOutput;
                    command.Parameters.Add(p);

                    if (closeOnExit)
                    {
                        await context.Database.OpenConnectionAsync().ConfigureAwait(true);
                        await context.Database.BeginTransactionAsync().ConfigureAwait(true);
                    }

                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();

                    await command.ExecuteNonQueryAsync().ConfigureAwait(true);

                    object uniqueId = command.Parameters["@uniqueId"].Value;
                    // A null output gives -1; any other value is converted to int. For example, an
                    // output of 7 sets UniqueId to 7.
                    licenseUser.UniqueId = uniqueId == null ? -1 : uniqueId.ConvertTo<int>((CultureInfo)null);

                    // Only a transaction this method began is committed; a caller's transaction is
                    // left for the caller.
                    if (closeOnExit && context.Database.CurrentTransaction != null)
                    {
                        await context.Database.CurrentTransaction.CommitAsync().ConfigureAwait(true);
                    }
                }
            }
            catch (Exception ex)
            {
                // Only the transaction this method began is rolled back. The exception is then
                // logged and not rethrown, so a failed save still completes normally, and UniqueId
                // keeps its old value if the failure came before the output was read.
                if (context.Database.CurrentTransaction != null && closeOnExit)
                {
                    await context.Database.CurrentTransaction.RollbackAsync().ConfigureAwait(true);
                }

                typeof(LicenseUserBehavior).Logger().Error(ex);
            }
            finally
            {
                if (closeOnExit)
                {
                    // Closes only a connection that this method opened.
                    await context.Database.CloseConnectionAsync().ConfigureAwait(true);
                }
            }
        }
    }
}
