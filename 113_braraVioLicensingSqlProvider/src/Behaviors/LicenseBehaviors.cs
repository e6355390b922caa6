/*
 * Persists and removes licenses through the EF Core context's underlying ADO.NET connection rather
 * than its change tracker. The interface overloads narrow their argument with ArgumentIsOfType and
 * forward to the LicenseBase overloads. SaveAsync runs a stored procedure, reads the row id back,
 * and then saves or drops the license's property group. When the connection was closed on entry,
 * all of that happens between a single open-and-begin and a single commit. Callers that pass an
 * already open connection keep control of that connection and of any transaction on it.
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
    /// Defines the LicenseBehaviors type.
    /// </summary>
    public static class LicenseBehaviors
    {
        /// <summary>
        /// remove
        /// </summary>
        /// <param name="license">Instance to work on</param>
        /// <param name="context">Provide underlying data</param>
        public static async Task DropAsync(this ILicense license, LicensingDataContext context) => await DropAsync(license.ArgumentIsOfType<braraVio.Licensing.Shared.LicenseBase>(), context.ArgumentIsOfType<LicensingDataContext>()).ConfigureAwait(true);

        /// <summary>
        /// remove
        /// </summary>
        /// <param name="license">Instance to work on</param>
        /// <param name="context">Provide underlying data</param>
        public static async Task DropAsync(this braraVio.Licensing.Shared.LicenseBase license, LicensingDataContext context)
        {
            // Delegates to the shared DropAsync extension and names the "Licenses" table as its
            // target.
            await license.DropAsync("Licenses", context).ConfigureAwait(true);
        }

        /// <summary>
        /// Returns a string representation of an encrpyted license
        /// </summary>
        /// <param name="license">The license to package</param>
        /// <returns>String</returns>
        public static string Encode(this ILicense license) => Encode(license.ArgumentIsOfType<braraVio.Licensing.Shared.LicenseBase>());

        /// <summary>
        /// Returns a string representation of an encrpyted license
        /// </summary>
        /// <param name="license">The license to package</param>
        /// <returns>String</returns>
        public static string Encode(this braraVio.Licensing.Shared.LicenseBase license) => braraVio.Licensing.Shared.LicenseBase.Encode(license);

        /// <summary>
        /// persist
        /// </summary>
        /// <param name="license">Instance to work on</param>
        /// <param name="context">Provide underlying data</param>
        public static async Task SaveAsync(this ILicense license, LicensingDataContext context) => await SaveAsync(license.ArgumentIsOfType<braraVio.Licensing.Shared.LicenseBase>(), context.ArgumentIsOfType<LicensingDataContext>()).ConfigureAwait(true);

        /// <summary>
        /// persist
        /// </summary>
        /// <param name="license">Instance to work on</param>
        /// <param name="context">Provide underlying data</param>
        public static async Task SaveAsync(this braraVio.Licensing.Shared.LicenseBase license, LicensingDataContext context)
        {
            // If the connection is already open, the caller owns it and any transaction on it, and
            // this method never opens, begins, commits or closes. Only a connection that was
            // closed on entry makes this method the owner of both.
            bool closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;

            try
            {
                using (DbCommand command = context.Database.GetDbConnection().CreateCommand())
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = "[org].[spInsertLicense]";

                    // The procedure is called with CommandType.StoredProcedure, which binds
                    // parameters by name, so each name here must match one the procedure declares.
                    command.Parameters.Add(command.CreateParameter("@currentUser", context.CurrentUserObjectId));
                    command.Parameters.Add(command.CreateParameter("@objectId", license.ObjectId));
                    command.Parameters.Add(command.CreateParameter("@masterLicenseKey", license.MasterLicenseKey));
                    command.Parameters.Add(command.CreateParameter("@name", license.Name));
                    command.Parameters.Add(command.CreateParameter("@shortName", license.ShortName));
                    command.Parameters.Add(command.CreateParameter("@licenseType", license.LicenseType));
                    command.Parameters.Add(command.CreateParameter("@version", license.Version));
                    command.Parameters.Add(command.CreateParameter("@expires", license.Expires));
                    command.Parameters.Add(command.CreateParameter("@maxUsers", license.MaxUsers));
                    command.Parameters.Add(command.CreateParameter("@maxUsersConcurrent", license.MaxUsersConcurrent));
                    command.Parameters.Add(command.CreateParameter("@serialNo", license.SerialNumber));
                    command.Parameters.Add(command.CreateParameter("@lastDownload", license.LastDownloadValue));
                    command.Parameters.Add(command.CreateParameter("@checksum", license.Checksum));
                    command.Parameters.Add(command.CreateParameter("@isLocked", license.IsLocked));
                    command.Parameters.Add(command.CreateParameter("@comment", license.Comment));

                    // UniqueId both goes in and comes back out, so the procedure can hand back the
                    // stored row's id through this same parameter.
                    var p = command.CreateParameter("@uniqueId", license.UniqueId);
                    p.Direction = ParameterDirection.InputOutput;
                    command.Parameters.Add(p);

                    // The connection is opened and the transaction begun only after the command is
                    // fully built, and only when this method owns the connection.
                    if (closeOnExit)
                    {
                        await context.Database.OpenConnectionAsync().ConfigureAwait(true);
                        await context.Database.BeginTransactionAsync().ConfigureAwait(true);
                    }

                    // A command does not join the context's transaction by itself, and ADO.NET
                    // providers such as SqlClient refuse to run a command on a connection with a
                    // pending local transaction unless that transaction is assigned. The value is
                    // null when the caller's open connection has no transaction.
                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();

                    await command.ExecuteNonQueryAsync().ConfigureAwait(true);

                    object uniqueId = command.Parameters["@uniqueId"].Value;
                    // A null output becomes -1; any other value is converted to int. For example,
                    // an output of 42 sets UniqueId to 42.
                    license.UniqueId = uniqueId == null ? -1 : uniqueId.ConvertTo<int>((CultureInfo)null);

                    // This runs before the commit, so a failure while saving or dropping the
                    // property group reaches the catch and rolls back the transaction this method
                    // began. When no property group is attached, any stored group under the
                    // license key is removed.
                    if (license.PropertyGroupInstance != null)
                    {
                        await context.SaveAsync(license.PropertyGroupInstance);
                    }
                    else
                    {
                        await new PropertyGroup(license.LicenseKey, false).DropAsync("PropertyGroups", context).ConfigureAwait(true);
                    }

                    // Only a transaction this method began is committed here; a caller's
                    // transaction stays open for the caller to commit.
                    if (closeOnExit && context.Database.CurrentTransaction != null)
                    {
                        await context.Database.CurrentTransaction.CommitAsync().ConfigureAwait(true);
                    }

                    // This line is reached only after the execute and any commit succeed, so a
                    // failed save leaves the modified flag set.
                    license.ClearIsModified();
                }
            }
            catch (Exception ex)
            {
                // Only a transaction this method began is rolled back, not one the caller started,
                // before the error is logged and rethrown.
                if (context.Database.CurrentTransaction != null && closeOnExit)
                {
                    await context.Database.CurrentTransaction.RollbackAsync().ConfigureAwait(true);
                }

                typeof(LicenseBehaviors).Logger().Error(ex);
                throw;
            }
            finally
            {
                if (closeOnExit)
                {
                    // Runs on success and failure alike and puts the connection back into the
                    // closed state it had on entry.
                    await context.Database.CloseConnectionAsync().ConfigureAwait(true);
                }
            }
        }
    }
}
