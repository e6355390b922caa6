using log4net;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage;
using System;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Threading.Tasks;
using TB.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts;
using braraVio.Data.Shared;
using braraVio.Data.SqlProvider.Extensions;
using braraVio.Data.SqlProvider;
using braraVio.Security.Data;
using System.ComponentModel.DataAnnotations.Schema;
using System.Globalization;
using Microsoft.Data.SqlClient;

namespace braraVio.Security.Shared.SqlProvider.Behaviors
{
    /// <summary>This class defines a set of custom actions for passive storage classes of type 'Permission'.</summary>  
    public static class PermissionBehavior
    {
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(PermissionBehavior));

        /// <summary>
        /// Add a SubPermission.
        /// </summary>
        /// <param name="permission">
        /// Permission to add SubPermissions.
        /// <para>
        /// IMPORTANT: permission must be valid and saved before call this extension. 
        /// An invalid Permission will cause an exception.
        /// </para>
        /// </param>
        /// <param name="subPermission">SubPermission to add.</param>
        /// <param name="context">The Data Manipulation Context.</param>
        public static async Task AddSubPermissionAsync(this IPermission permission, IPermission subPermission, SecurityDataContext context)
        {
            // The interface overloads only check the runtime type and forward, so any IPermission
            // that is not a Permission fails here before any database access.
            await AddSubPermissionAsync(Guard.ArgumentIsOfType<Permission>(permission), Guard.ArgumentIsOfType<Permission>(subPermission), context);
        }

        /// <summary>
        /// Add a SubPermission.
        /// </summary>
        /// <param name="permission">
        /// Permission to add SubPermissions.
        /// <para>
        /// IMPORTANT: permission must be valid and saved before call this extension. 
        /// An invalid Permission will cause an exception.
        /// </para>
        /// </param>
        /// <param name="subPermission">SubPermission to add.</param>
        /// <param name="context">The Data Manipulation Context.</param>
        public static async Task AddSubPermissionAsync(this Permission permission, Permission subPermission, SecurityDataContext context)
        {
            // Only the two object ids are set; the mapping save below looks the pair up and
            // inserts it only when missing.
            var ret = new PermissionsMap
            {
                OwnerObjectId = permission.ObjectId,
                PermissionObjectId = subPermission.ObjectId
            };
            await SaveAsync(ret, context);
        }

        /// <summary>
        /// A convenience method, which assigns this permission to a user.
        /// <para>Permission can't be global.</para>
        /// </summary>
        /// <param name="permission"></param>
        /// <param name="userObjectId">The <see cref="User.ObjectId"/> to assign permission to.</param>
        /// <param name="context"></param>
        public static async Task AssignUserAsync(this IPermission permission, Guid userObjectId, SecurityDataContext context)
        {
            await AssignUserAsync(Guard.ArgumentIsOfType<Permission>(permission), userObjectId, context);
        }

        /// <summary>
        /// A convenience method, which assigns this permission to a user.
        /// <para>Permission can't be global.</para>
        /// </summary>
        /// <param name="permission"></param>
        /// <param name="userObjectId">The <see cref="User.ObjectId"/> to assign permission to.</param>
        /// <param name="context"></param>
        public static async Task AssignUserAsync(this Permission permission, Guid userObjectId, SecurityDataContext context)
        {
            Guard.ArgumentNotNull(context, nameof(context));
            Guard.ArgumentNotNull(permission, nameof(permission));

            // The connection state is read before anything runs: if it is closed, this method
            // opens it, starts a transaction, and later commits and closes; if it is already open,
            // the command joins whatever transaction the caller has and nothing is committed or
            // closed here.
            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;
            try
            {
                using var command = context.Database.GetDbConnection().CreateCommand();
                command.CommandType = CommandType.StoredProcedure;
                command.CommandText = "[org].[spInsertUserPermission]";

                command.Parameters.Add(new SqlParameter("@currentUser", context.CurrentUserObjectId));
                command.Parameters.Add(new SqlParameter("@userObjectId", userObjectId));
                command.Parameters.Add(new SqlParameter("@permissionObjectId", permission.ObjectId));
                command.Parameters.Add(new SqlParameter
                {
                    ParameterName = "@uniqueId",
                    SqlDbType = SqlDbType.Int,
                    Direction = ParameterDirection.Output
                });

                if (closeOnExit)
                {
                    await context.Database.OpenConnectionAsync();
                    await context.Database.BeginTransactionAsync();
                }

                // Attaching the current transaction is required because the command was created
                // directly on the connection; without it, a command on a connection with a pending
                // transaction fails. It is null when the caller holds an open connection without a
                // transaction.
                command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                await command.ExecuteNonQueryAsync();

                if (context.Database.CurrentTransaction != null && closeOnExit)
                {
                    await context.Database.CurrentTransaction.CommitAsync();
                }
            }
            catch (Exception ex)
            {
                // Like the commit, the rollback is limited to a transaction begun here; a caller's
                // transaction is left to the caller.
                if (context.Database.CurrentTransaction != null && closeOnExit)
                {
                    await context.Database.CurrentTransaction.RollbackAsync();
                }
                _logger.Error(ex);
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

        /// <summary>
        /// Deletes this <see cref="UserPermission"/>.
        /// <para>IMPORTANT: Entity must be valid!</para>
        /// </summary>
        /// <param name="userPermission">this UserPermission.</param>
        /// <param name="context"></param>
        public static async Task DropAsync(this UserPermission userPermission, SecurityDataContext context)
        {
            // The connection is opened through the context, as it is closed through the context in
            // the finally block.
            var closeOnExit = context.Database.GetDbConnection()?.State != ConnectionState.Open;

            try
            {

                using var command = context.Database.GetDbConnection().CreateCommand();
                command.CommandType = CommandType.Text;
                command.CommandText = "DELETE FROM [org].[UserPermissions] WHERE [UserObjectId] = @userObjectId AND [PermissionObjectId]=@permissionObjectId";
                command.Parameters.Add(new SqlParameter("@userObjectId", userPermission.UserObjectId));
                command.Parameters.Add(new SqlParameter("@permissionObjectId", userPermission.PermissionObjectId));

                if (closeOnExit)
                {
                    await context.Database.OpenConnectionAsync();
                    await context.Database.BeginTransactionAsync();
                }
                command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                await command.ExecuteNonQueryAsync();

                if (context.Database.CurrentTransaction != null && closeOnExit)
                {
                    await context.Database.CurrentTransaction.CommitAsync();
                }
            }
            catch (Exception ex)
            {
                // Only a transaction begun here is rolled back, so a caller's transaction survives
                // a failed delete.
                if (context.Database.CurrentTransaction != null && closeOnExit)
                {
                    await context.Database.CurrentTransaction.RollbackAsync();
                }
                LoggerExtensions.Logger(typeof(CommandBehavior)).Error(ex, $"FAILED dropping {userPermission}");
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

        /// <summary>
        /// Iterates over all properties in this <see cref="Permission"/>,
        /// and if the reader contains a matching value it will be assigned to the property.
        /// <para>This is used for a data-driven system with dynamical defined fields.</para>
        /// </summary>
        /// <param name="permission"></param>
        /// <param name="reader"></param>
        public static void FromDbReader(this Permission permission, DbDataReader reader)
        {
            var props = typeof(Permission).GetProperties();

            foreach (var sp in props)
            {
                var idx = -1;
                try
                {
                    // special case: Type has 'CreatedBy' and 'ModifiedBy' but these are object ids and in DB 'CreatedByObjectId' and 'ModifiedByObjectId'
                    var fieldName = sp.Name == "CreatedByObjectId" 
                        ? "CreatedBy" 
                        : sp.Name == "ModifiedByObjectId" 
                            ? "ModifiedBy" 
                            : sp.Name;
                    var found = false;
                    // Columns are matched by a linear, case-insensitive search, so the first
                    // column whose name matches wins and a property with no column keeps its
                    // current value.
                    for (var i = 0; i < reader.FieldCount; i++)
                    {
                        if (reader.GetName(i).Equals(fieldName, StringComparison.InvariantCultureIgnoreCase))
                        {
                            found = true;
                            idx = i;
                            break;
                        }
                    }

                    if (!found)
                    {
                        continue;
                    }
                }
                catch (IndexOutOfRangeException)
                {
                    continue;
                }

                if (idx < 0)
                {
                    continue;
                }

                var val = reader.GetValue(idx); 
                // A NULL column leaves the property unchanged, so defaults set on the object
                // survive instead of being overwritten with null.
                if (val == DBNull.Value)
                {
                    continue;
                }
                // The raw reader value is assigned without conversion, so the column type must
                // match the property type or SetValue throws.
                sp.SetValue(permission, val);
            }
        }

        /// <summary>
        /// Iterates over all properties in this <see cref="Permission"/>,
        /// and if the reader contains a matching value it will be assigned to the property.
        /// <para>This is used for a data-driven system with dynamical defined fields.</para>
        /// </summary>
        /// <param name="permission"></param>
        /// <param name="reader"></param>
        public static async Task FromDbReaderAsync(this Permission permission, DbDataReader reader)
        {
            // Runs the synchronous mapping on a thread-pool thread; the reader is not advanced, so
            // it must already be positioned on a row.
            await Task.Run(() => permission.FromDbReader(reader));
        }

        /// <summary>Save this record.</summary>  
        public static async Task SaveAsync(this IPermission permission, SecurityDataContext context)
        {
            await SaveAsync(Guard.ArgumentIsOfType<Permission>(permission), context);
        }

        /// <summary>Save this record.</summary>  
        public static async Task SaveAsync(this Permission permission, SecurityDataContext context)
        {
            Guard.ArgumentNotNull(context, nameof(context));
            Guard.ArgumentNotNull(permission, nameof(permission));
            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;

            // The column order and types must match the table-valued parameter type used by the
            // stored procedure, because structured parameters are matched by position.
            var dataTable = new DataTable();
            dataTable.Columns.Add("ReferenceObjectId", typeof(Guid));
            dataTable.Columns.Add("Culture", typeof(string));
            dataTable.Columns.Add("IsoLanguage", typeof(string));
            dataTable.Columns.Add("Value", typeof(string));

            foreach (var t in permission.Translations)
            {
                var row = dataTable.NewRow();
                row["ReferenceObjectId"] = permission.ObjectId;
                row["Culture"] = t.Culture;
                // When no ISO language is given, the three-letter code is derived from the
                // culture, e.g. "de-DE" gives "deu". An unknown culture name makes GetCultureInfo
                // throw before any database work starts.
                row["IsoLanguage"] = t.IsoLanguage ?? CultureInfo.GetCultureInfo(t.Culture).ThreeLetterISOLanguageName;
                row["Value"] = t.Value;
                dataTable.Rows.Add(row);
            }

            try
            {
                using var command = context.Database.GetDbConnection().CreateCommand();
                command.CommandType = CommandType.StoredProcedure;
                command.CommandText = "[org].[spInsertPermission]";

                command.Parameters.Add(command.CreateParameter("@currentUser", context.CurrentUserObjectId));
                command.Parameters.Add(command.CreateParameter("@objectId", permission.ObjectId));
                command.Parameters.Add(command.CreateParameter("@name", permission.Name));
                command.Parameters.Add(command.CreateParameter("@comment", permission.Comment));
                command.Parameters.Add(command.CreateParameter("@isBuiltIn", permission.IsBuiltIn));
                command.Parameters.Add(command.CreateParameter("@isLocked", false));
                command.Parameters.Add(command.CreateParameter("@windowsSID", permission.WindowsSid));
                // UniqueId is both sent and returned; a value of 0 marks a new record, which
                // decides below whether the id or the modification stamp is read back.
                command.Parameters.Add(command.CreateParameter("@uniqueId", permission.UniqueId, ParameterDirection.Output));
                command.Parameters.Add(command.CreateParameter("@modifiedOn", DbType.DateTime2, ParameterDirection.Output));
                command.Parameters.Add(new SqlParameter("@translations", dataTable) { SqlDbType = SqlDbType.Structured });

                if (closeOnExit)
                {
                    await context.Database.OpenConnectionAsync();
                    await context.Database.BeginTransactionAsync();
                }

                command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                await command.ExecuteNonQueryAsync();

                // For a new record the generated id is copied back; for an existing one only the
                // modification time and modifying user are updated, so ModifiedOn is never set on
                // first insert.
                if (permission.UniqueId == 0)
                {
                    permission.UniqueId = command.Parameters["@uniqueId"].Value.To<int>();
                }
                else
                {
                    permission.ModifiedOn = command.Parameters["@modifiedOn"]?.Value?.To<DateTime>();
                    permission.ModifiedByObjectId = context.CurrentUserObjectId;
                }

                if (permission.HasProperties)
                {
                    // Properties are saved on the same connection and inside the same transaction,
                    // so a failure there also rolls back the permission row and translations.
                    await permission.PropertyGroupInstance.SaveAsync((SharedDataContext)context);
                }

                if (context.Database.CurrentTransaction != null && closeOnExit)
                {
                    await context.Database.CurrentTransaction.CommitAsync();
                }
                // The modified flag is cleared only after every step has succeeded and a
                // transaction opened here has committed; any failure leaves the object marked as
                // modified.
                permission.ClearIsModified();
            }
            catch (Exception ex)
            {
                if (context.Database.CurrentTransaction != null && closeOnExit)
                {
                    await context.Database.CurrentTransaction.RollbackAsync();
                }
                _logger.Error(ex);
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

        /// <summary>
        /// Save this PermissionMap, if it doesn't exits. Otherwise nothing will be commit.
        /// </summary>  
        public static async Task SaveAsync(this PermissionsMap mapping, SecurityDataContext context)
        {
            Guard.ArgumentNotNull(context, nameof(context));
            Guard.ArgumentNotNull(mapping, nameof(mapping));
            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;

            try
            {
                using var command = context.Database.GetDbConnection().CreateCommand();
                command.CommandType = CommandType.Text;
                command.CommandText = "SELECT [UniqueId] FROM [org].[PermissionsMap] WHERE [OwnerObjectId] = @owner AND [PermissionObjectId] = @permission";
                command.Parameters.Add(new SqlParameter("@owner", mapping.OwnerObjectId));
                command.Parameters.Add(new SqlParameter("@permission", mapping.PermissionObjectId));

                if (closeOnExit)
                {
                    await context.Database.OpenConnectionAsync();
                    await context.Database.BeginTransactionAsync();
                }

                command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                using (var reader = await command.ExecuteReaderAsync())
                {
                    // A single existing row is enough to skip the insert, so saving the same
                    // owner/sub-permission pair twice leaves one mapping. The early return still
                    // runs the finally block and closes a connection opened here, but the
                    // transaction begun here is neither committed nor rolled back on this path.
                    if (reader.HasRows)
                    {
                        return;
                    }
                }

                // The command is reused, so @owner and @permission stay bound from the lookup
                // above; only the creator parameter is added.
                command.CommandText = "INSERT INTO [org].[PermissionsMap] ( [OwnerObjectId], [PermissionObjectId], [CreatedBy] ) VALUES ( @owner, @permission, @userObjectId )";
                command.Parameters.Add(new SqlParameter("@userObjectId", context.CurrentUserObjectId));
                await command.ExecuteNonQueryAsync();

                if (closeOnExit && context.Database.CurrentTransaction != null)
                {
                    // Commits only a transaction this method began; when the caller already held
                    // an open connection, its transaction stays in the caller's hands.
                    context.Database.CommitTransaction();
                }
            }
            catch (Exception ex)
            {
                // Rollback is limited to a transaction begun here, so a failure inside a caller's
                // transaction leaves the decision to the caller.
                if (closeOnExit && context.Database.CurrentTransaction != null)
                {
                    context.Database.RollbackTransaction();
                }
                _logger.Error(ex);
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

        /// <summary>Save this record.</summary>  
        public static async Task SaveAsync(this UserPermission userPermission, SecurityDataContext context)
        {
            Guard.ArgumentNotNull(context, nameof(context));
            Guard.ArgumentNotNull(userPermission, nameof(userPermission));
            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;

            try
            {
                using var command = context.Database.GetDbConnection().CreateCommand();
                command.CommandType = CommandType.StoredProcedure;
                command.CommandText = "[org].[spInsertUserPermission]";
                command.Parameters.Add(new SqlParameter("@currentUser", context.CurrentUserObjectId));
                command.Parameters.Add(new SqlParameter("@userObjectId", userPermission.UserObjectId));
                command.Parameters.Add(new SqlParameter("@permissionObjectId", userPermission.PermissionObjectId));
                command.Parameters.Add(new SqlParameter
                {
                    ParameterName = "@uniqueId",
                    SqlDbType = SqlDbType.Int,
                    Direction = ParameterDirection.Output,
                    Value = userPermission.UniqueId
                });

                if (closeOnExit)
                {
                    await context.Database.OpenConnectionAsync();
                    await context.Database.BeginTransactionAsync();
                }

                command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                await command.ExecuteNonQueryAsync();

                if (context.Database.CurrentTransaction != null && closeOnExit)
                {
                    await context.Database.CurrentTransaction.CommitAsync();
                }

                // The id is read after the commit; at that point a failure can no longer roll back
                // the saved row.
                if (command.Parameters["@uniqueId"].Value is int id && id > 0)
                {
                    userPermission.UniqueId = id;
                }
            }
            catch (Exception)
            {
                if (context.Database.CurrentTransaction != null && closeOnExit)
                {
                    await context.Database.CurrentTransaction.RollbackAsync();
                }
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

        /// <summary>
        /// Convenience method, returns sub permission Object ids as <see cref="DataTable"/> with one column named 'ObjectId' (for upsert).
        /// </summary>
        /// <param name="permission"></param>
        public static DataTable SubPermissionsAsDataTable(this IPermission permission)
        {
            return SubPermissionsAsDataTable(Guard.ArgumentIsOfType<Permission>(permission));
        }

        /// <summary>
        /// Convenience method, returns sub permission Object ids as <see cref="DataTable"/> with one column named 'ObjectId' (for upsert).
        /// </summary>
        /// <param name="permission"></param>
        public static DataTable SubPermissionsAsDataTable(this Permission permission)
        {
            var ids = permission.SubPermissions.Select(s => s.ObjectId);
            var tbl = new DataTable();
            // The column is untyped, so ids are stored as strings and converted by the server to
            // the table type's column. An empty sub-permission list yields an empty table, which
            // the update procedure receives as "no sub-permissions".
            tbl.Columns.Add(new DataColumn("ObjectId"));
            foreach (var id in ids)
            {
                var row = tbl.NewRow();
                row["ObjectId"] = id;
                tbl.Rows.Add(row);
            }
            return tbl;
        }

        /// <summary>
        /// Update SubPermissions.
        /// <para>
        /// Adds SubPermissions that are present in the SubPermissions of the applying Permission and removes not present.
        /// </para>
        /// </summary>
        /// <param name="permission">
        /// Permission to apply changes.
        /// <para>IMPORTANT: permission must be valid and saved before call this extension. An invalid Permission will cause an exception.</para>
        /// </param>
        /// <param name="context"></param>
        public static async Task UpdateSubPermissionsAsync(this IPermission permission, SecurityDataContext context)
        {
            await UpdateSubPermissionsAsync(Guard.ArgumentIsOfType<Permission>(permission), context);
        }

        /// <summary>
        /// Update SubPermissions.
        /// <para>
        /// Adds SubPermissions that are present in the SubPermissions of the applying Permission and removes not present.
        /// </para>
        /// </summary>
        /// <param name="permission">
        /// Permission to apply changes.
        /// <para>IMPORTANT: permission must be valid and saved before call this extension. An invalid Permission will cause an exception.</para>
        /// </param>
        /// <param name="context"></param>
        public static async Task UpdateSubPermissionsAsync(this Permission permission, SecurityDataContext context)
        {
            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;
            try
            {
                using var command = context.Database.GetDbConnection().CreateCommand();
                command.CommandType = CommandType.StoredProcedure;
                command.CommandText = "[org].[spUpdateSubPermissions]";
                command.Parameters.Add(new SqlParameter("@userObjectId", context.CurrentUserObjectId));
                command.Parameters.Add(new SqlParameter("@ownerObjectId", permission.ObjectId));
                // The full current list is sent, so the procedure can both add and remove links in
                // one call; sub-permissions not in the list are removed.
                command.Parameters.Add(new SqlParameter("@subIds", permission.SubPermissionsAsDataTable()) { SqlDbType = SqlDbType.Structured });

                if (closeOnExit)
                {
                    await context.Database.OpenConnectionAsync();
                    await context.Database.BeginTransactionAsync();
                }

                command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                await command.ExecuteNonQueryAsync();

                if (closeOnExit && context.Database.CurrentTransaction != null)
                {
                    await context.Database.CurrentTransaction.CommitAsync();
                }
            }
            catch (Exception ex)
            {
                _logger.Error(ex);
                if (context.Database.CurrentTransaction != null && closeOnExit)
                {
                    await context.Database.CurrentTransaction.RollbackAsync();
                }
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
    }
}
