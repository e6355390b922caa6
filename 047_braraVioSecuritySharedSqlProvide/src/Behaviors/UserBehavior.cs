/*
 * Extension methods that write a User, its password and its two property groups to SQL Server by
 * running stored procedures and text commands on the Entity Framework contexts' own connections.
 * Each public async method records whether the connection was already open. If it was closed, the
 * method opens it, begins a transaction, commits on success, rolls back on exception and closes it
 * in finally. If it was already open, the method joins whatever transaction is current and leaves
 * commit and close to the caller. ChangePasswordAsync hashes the new password, stores the salt on
 * the authentication record and the hash on the user, and then calls SaveAsync. SaveAsync runs the
 * user procedure and then the private SavePropertiesAsync on the same command, which rewrites the
 * private and public property groups. The IUser and synchronous overloads all lead into the async
 * User versions.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Reflection;
using System.Security;
using System.Threading.Tasks;
using Microsoft.Data.SqlClient;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage;
using braraVio.Common.Crypto;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Data.SqlProvider.Extensions;
using braraVio.Security.Contracts.Diagnostics;
using braraVio.Security.Data;
using TB.ComponentModel;

// ReSharper disable once CheckNamespace
namespace braraVio.Security.Shared.SqlProvider.Behaviors
{
    /// <summary>
    /// This class defines specific mehotds for <see cref="User"/>.
    /// </summary>
    public static class UserBehavior
    {
        /// <summary>
        /// Sets a new password hash for the user.
        /// </summary>
        /// <param name="user">The <see cref="IUser">user</see> instance.</param>
        /// <param name="newPassword">The new <see cref="SecureString">password</see>.</param>
        /// <param name="oldPassword">The old <see cref="SecureString">password</see> to verid.</param>
        /// <param name="context">The <see cref="SecurityDataContext"/> context.</param>
        /// <param name="authContext">The <see cref="AuthenticationDataContext"/> context.</param>
        /// <param name="validateOld">Indicates whether to verify the existing password.</param>
        public static void ChangePassword(
            this IUser user,
            SecurityDataContext context,
            AuthenticationDataContext authContext,
            SecureString oldPassword, SecureString newPassword, 
            bool validateOld = true)
        {
            // Narrows the interface with ArgumentIsOfType<User> and forwards, so the password
            // logic exists only once, in the User async overload.
            ChangePassword(user.ArgumentIsOfType<User>(), context, authContext, oldPassword, newPassword, validateOld);
        }

        /// <summary>
        /// Sets a new password hash for the user.
        /// </summary>
        /// <param name="user">The <see cref="User">user</see> instance.</param>
        /// <param name="newPassword">The new <see cref="SecureString">password</see>.</param>
        /// <param name="oldPassword">The old <see cref="SecureString">password</see> to verid.</param>
        /// <param name="context">The <see cref="SecurityDataContext"/> context.</param>
        /// <param name="authContext">The <see cref="AuthenticationDataContext"/> context.</param>
        /// <param name="validateOld">Indicates whether to verify the existing password.</param>
        public static void ChangePassword(
            this User user, 
            SecurityDataContext context,
            AuthenticationDataContext authContext,
            SecureString oldPassword, SecureString newPassword, 
            bool validateOld = true)
        {
            // Blocks on the async version with GetAwaiter().GetResult(), so an exception from it
            // surfaces as itself rather than wrapped in an AggregateException.
            ChangePasswordAsync(user, context, authContext, oldPassword, newPassword, validateOld).GetAwaiter().GetResult();
        }

        /// <summary>
        /// Sets a new password hash for the user.
        /// </summary>
        /// <param name="user">The <see cref="IUser">user</see> instance.</param>
        /// <param name="newPassword">The new <see cref="SecureString">password</see>.</param>
        /// <param name="oldPassword">The old <see cref="SecureString">password</see> to verid.</param>
        /// <param name="context">The <see cref="SecurityDataContext"/> context.</param>
        /// <param name="authContext">The <see cref="AuthenticationDataContext"/> context.</param>
        /// <param name="validateOld">Indicates whether to verify the existing password.</param>
        public static async Task ChangePasswordAsync(
            this IUser user,
            SecurityDataContext context,
            AuthenticationDataContext authContext,
            SecureString oldPassword, SecureString newPassword, 
            bool validateOld = true)
        {
            // Narrows the interface and awaits the User overload, which does all the work.
            await ChangePasswordAsync(user.ArgumentIsOfType<User>(), context, authContext, oldPassword, newPassword, validateOld);
        }

        /// <summary>
        /// Sets a new password hash for the user.
        /// </summary>
        /// <param name="user">The <see cref="User">user</see> instance.</param>
        /// <param name="newPassword">The new <see cref="SecureString">password</see>.</param>
        /// <param name="oldPassword">The old <see cref="SecureString">password</see> to verid.</param>
        /// <param name="context">The <see cref="SecurityDataContext"/> context.</param>
        /// <param name="authContext">The <see cref="AuthenticationDataContext"/> context.</param>
        /// <param name="validateOld">Indicates whether to verify the existing password.</param>
        public static async Task ChangePasswordAsync(
            this User user, 
            SecurityDataContext context,
            AuthenticationDataContext authContext,
            SecureString oldPassword, SecureString newPassword,
            bool validateOld = true)
        {
            // The arguments are checked before any connection state is read or changed.
            user.ArgumentNotNull(nameof(user));
            context.ArgumentNotNull(nameof(context));

            // closeOnExit records whether this call owns the security connection. For example, a
            // closed connection gives true, so the method opens it, begins a transaction, commits
            // and closes it. An already open connection gives false, so the method runs inside the
            // caller's transaction and never commits, rolls back or closes it.
            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;
            // The authentication context is tracked separately, so each context's open, commit and
            // close follow its own state on entry.
            var authCloseOnExit = authContext.Database.GetDbConnection().State != ConnectionState.Open;
            try
            {
                //Open connection (if needed) and maintain open state until method end...
                //
                if (closeOnExit)
                {
                    // Opening explicitly keeps the connection open across the several commands
                    // that follow, until CloseConnectionAsync is called in finally.
                    await context.Database.OpenConnectionAsync();
                    // The later commands attach this transaction by reading CurrentTransaction.
                    await context.Database.BeginTransactionAsync();
                }

                // The authentication context gets its own connection and transaction, so its
                // writes commit or roll back independently of the security context.
                if (authCloseOnExit)
                {
                    // Opens the authentication connection and holds it open until the matching
                    // close in finally.
                    await authContext.Database.OpenConnectionAsync();
                    await authContext.Database.BeginTransactionAsync();
                }

                // An old password is required when validation is requested or when the user is an
                // administrator, so an administrator with validateOld false and a null oldPassword
                // still ends in the exception below.
                if (validateOld || user.IsAdministrator)
                {
                    if (oldPassword == null)
                    {
                        // Because the security transaction may already be open at this point, this
                        // throw passes through the catch, which rolls back whatever this call
                        // began.
                        throw new InvalidOperationException("No password found to validate");
                    }
                }

                //
                // Get the authentication info
                //
                var authInfo = authContext.Authentications.FirstOrDefault(p => p.ObjectId == user.ObjectId);

                // When validateOld is false, no comparison is made, even if an old password is
                // supplied.
                if (validateOld)
                {
                    // The old password must match the stored hash and its salt from the
                    // authentication store, as at login.
                    if (authInfo == null || !PasswordHashProvider.VerifyPassword(oldPassword,
                            new PasswordHashInfo { Hash = user.Password, Salt = authInfo.HashValue }))
                    {
                        // A missing authentication record and a wrong password both raise the same
                        // reason, so the caller cannot tell them apart.
                        throw new InvalidCredentialsException(InvalidCredentialReason.Authentication);
                    }
                }

                // The new hash and salt are stored in two places: the salt goes on the
                // authentication record and the hash on the user row.
                var passwordHash = PasswordHashProvider.CreateHashInfo(newPassword, false);
            
                // A user with no authentication record gets a new one, stamped with the
                // authentication context's current user and the UTC time.
                if (authInfo == null)
                {
                    authInfo = new AuthenticationInfo { ObjectId = user.ObjectId,
                        CreatedByObjectId = authContext.CurrentUserObjectId,
                        CreatedOn = DateTime.UtcNow };
                }

                // The authentication record is saved before the user row. If the user save throws,
                // the catch also rolls back the authentication transaction when this call began
                // it.
                authInfo.HashValue = passwordHash.Salt;
                await authInfo.SaveAsync(authContext);

                // Password must be set before SaveAsync, because SaveAsync sends it as @password.
                // The connection is already open, so inside SaveAsync closeOnExit is false and its
                // command joins this method's transaction instead of committing on its own.
                user.Password = passwordHash.Hash;
                await user.SaveAsync(context);

                // Commits only a transaction this call began. The two contexts commit one after
                // the other and are not coordinated as a single unit.
                if (closeOnExit && context.Database.CurrentTransaction != null)
                {
                    await context.Database.CurrentTransaction.CommitAsync();
                }

                if (authCloseOnExit && authContext.Database.CurrentTransaction != null)
                {
                    await authContext.Database.CurrentTransaction.CommitAsync();
                }
            }
            catch (Exception)
            {
                // Rolls back only the transactions this call owns; a caller's transaction is left
                // for the caller to handle.
                if (context.Database.CurrentTransaction != null && closeOnExit)
                {
                    await context.Database.CurrentTransaction.RollbackAsync();
                }

                if (authContext.Database.CurrentTransaction != null && authCloseOnExit)
                {
                    await authContext.Database.CurrentTransaction.RollbackAsync();
                }

                // A bare throw rethrows the original exception with its stack trace intact.
                throw;
            }
            finally
            {
                // Runs after the commit or the rollback, and closes only the connections this call
                // opened.
                if (closeOnExit)
                {
                    await context.Database.CloseConnectionAsync();
                }

                if (authCloseOnExit)
                {
                    await authContext.Database.CloseConnectionAsync();
                }
            }
        }

        /// <summary>
        /// Saves the user entity.
        /// </summary>
        /// <param name="user">The <see cref="IUser">user</see> instance.</param>
        /// <param name="context">The <see cref="SecurityDataContext"/> context.</param>
        public static async Task SaveAsync(this IUser user, SecurityDataContext context)
        {
            // Narrows the interface and awaits the User overload.
            await user.ArgumentIsOfType<User>().SaveAsync(context);
        }

        /// <summary>
        /// Saves the user entity.
        /// </summary>
        /// <param name="user">The <see cref="User">user</see> instance.</param>
        /// <param name="context">The <see cref="SecurityDataContext"/> context.</param>
        public static async Task SaveAsync(this User user, SecurityDataContext context)
        {
            user.ArgumentNotNull(nameof(user));
            context.ArgumentNotNull(nameof(context));

            // Follows the same ownership rule as ChangePasswordAsync: open, begin, commit, roll
            // back and close happen only when the connection was closed on entry.
            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;
            try
            {
                using (var command = context.Database.GetDbConnection().CreateCommand())
                {
                    command.CommandType = CommandType.StoredProcedure;
                    // The same procedure serves new and existing users. The code below treats
                    // UniqueId 0 as a new user and any other value as an update.
                    command.CommandText = "[org].[spInsertUser]";
                    command.Parameters.Add(command.CreateParameter("@currentUser", context.CurrentUserObjectId));
                    command.Parameters.Add(command.CreateParameter("@objectId", user.ObjectId));
                    command.Parameters.Add(command.CreateParameter("@name", user.Name));
                    // A null Password is sent as a single space, so this parameter never carries
                    // null.
                    command.Parameters.Add(command.CreateParameter("@password", user.Password ?? " "));
                    command.Parameters.Add(command.CreateParameter("@displayName", user.DisplayName));
                    command.Parameters.Add(command.CreateParameter("@comment", user.Comment));
                    command.Parameters.Add(command.CreateParameter("@isBuiltIn", user.IsBuiltIn));
                    command.Parameters.Add(command.CreateParameter("@isLocked", user.IsLocked));
                    command.Parameters.Add(command.CreateParameter("@isRetired", user.IsRetired));
                    command.Parameters.Add(command.CreateParameter("@adminMode", user.AdminMode));
                    command.Parameters.Add(command.CreateParameter("@windowsName", user.WindowsName));
                    command.Parameters.Add(command.CreateParameter("@windowsSID", user.WindowsSid));
                    // @uniqueId carries the current UniqueId with output direction and is read
                    // back below for new users. @modifiedOn is output only and typed DateTime2.
                    command.Parameters.Add(command.CreateParameter("@uniqueId", user.UniqueId, ParameterDirection.Output));
                    command.Parameters.Add(command.CreateParameter("@modifiedOn", DbType.DateTime2, ParameterDirection.Output));

                    // The parameters are built first, and the connection is opened just before
                    // execution.
                    if (closeOnExit)
                    {
                        await context.Database.OpenConnectionAsync();
                        await context.Database.BeginTransactionAsync();
                    }

                    // A command created from the raw DbConnection does not join Entity Framework's
                    // transaction by itself, so the current transaction is attached explicitly. It
                    // is null when no transaction is active on an already open connection.
                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();

                    await command.ExecuteNonQueryAsync();

                    //
                    // Set the UniqueId
                    //
                    if (user.UniqueId == 0)
                    {
                        // For a new user, the id comes from the procedure's output, falling back
                        // to 0 if the parameter or its value is null. CreatedOn is set from the
                        // client's UTC clock.
                        user.UniqueId = command.Parameters["@uniqueId"]?.Value?.To<int>() ?? default(int);
                        user.CreatedOn = DateTime.UtcNow;
                        user.CreatedByObjectId = context.CurrentUserObjectId;
                    }
                    else
                    {
                        // For an existing user, ModifiedOn is taken from the procedure's output,
                        // not from the client clock.
                        user.ModifiedByObjectId = context.CurrentUserObjectId;
                        user.ModifiedOn = command.Parameters["@modifiedOn"]?.Value?.To<DateTime>();
                    }

                    // Reuses the same command, which is already bound to the open connection and
                    // the transaction, so the property writes commit or roll back together with
                    // the user row.
                    await SavePropertiesAsync(user, command, context.CurrentUserObjectId);

                    //
                    // Clear IsModified flags
                    //
                    user.ClearIsModified();

                    // Commits only when this call began the transaction, after the user row and
                    // both property groups have been written.
                    if (context.Database.CurrentTransaction != null & closeOnExit)
                    {
                        await context.Database.CurrentTransaction.CommitAsync();
                    }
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
                // Closes the connection only if this call opened it, whether the save succeeded or
                // failed.
                if (closeOnExit)
                {
                    await context.Database.CloseConnectionAsync();
                }
            }
        }

        /// <summary>
        /// Saves the properties as a private group.
        /// </summary>
        /// <param name="user">The <see cref="User">user</see> instance.</param>
        /// <param name="context">The <see cref="SecurityDataContext"/> context.</param>
        public static async Task SavePrivatePropertiesAsync(this User user, SecurityDataContext context)
        {
            // The arguments are checked before the connection state is read.
            user.ArgumentNotNull(nameof(user));
            context.ArgumentNotNull(nameof(context));

            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;
            try
            {
                // A null private property collection gives an empty table that still has all its
                // columns, so the log line shows a count of 0 and the procedure receives an empty
                // table.
                var dataProperties = ToDataTable(user.PrivatePropertiesInstances);
                typeof(UserBehavior).Logger().Debug($"Saving private properties for {user.Name}|count={dataProperties.Rows.Count}");

                using (var command = context.Database.GetDbConnection().CreateCommand())
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = "[org].[spInsertProperties]";
                    command.Parameters.Add(command.CreateParameter("@currentUser", context.CurrentUserObjectId));
                    command.Parameters.Add(command.CreateParameter("@groupObjectId", user.PrivatePropertiesId));
                    // The group name is built from the user's ObjectId. For example, a user with
                    // ObjectId g gets "User." + g without braces + ".Private".
                    command.Parameters.Add(command.CreateParameter("@groupName", "User." + user.ObjectId.ToStringWithoutBraces() + ".Private"));
                    // Both flags are sent as the integer 1 on every call.
                    command.Parameters.Add(command.CreateParameter("@createGroup", 1));
                    command.Parameters.Add(command.CreateParameter("@removeExisting", 1));
                    var sqlParameter = command.CreateParameter("@dataProperties", dataProperties);
                    // CreateParameter returns a parameter whose static type has no SqlDbType
                    // property, so reflection sets it to Structured on the runtime object. If the
                    // runtime type has no such property, the step is skipped.
                    var propInfo = sqlParameter.GetType().GetProperty("SqlDbType");
                    if (propInfo != null)
                    {
                        propInfo.SetValue(sqlParameter, SqlDbType.Structured);
                    }
                    command.Parameters.Add(sqlParameter);
                    // @uniqueId is sent as 0 with InputOutput direction.
                    var uniqueId = command.CreateParameter("@uniqueId", 0);
                    uniqueId.Direction = ParameterDirection.InputOutput;
                    command.Parameters.Add(uniqueId);

                    if (closeOnExit)
                    {
                        await context.Database.OpenConnectionAsync();
                        await context.Database.BeginTransactionAsync();
                    }

                    // Attaches the current transaction, as in SaveAsync, because a raw command
                    // does not join it by itself.
                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();

                    await command.ExecuteNonQueryAsync();

                    // Commits only when this call began the transaction.
                    if (context.Database.CurrentTransaction != null & closeOnExit)
                    {
                        await context.Database.CurrentTransaction.CommitAsync();
                    }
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
        /// Saves the properties, identifying which group to use.
        /// </summary>
        /// <param name="user">The <see cref="User">user</see> instance.</param>
        /// <param name="usePrivate">Indicates whether to use the <see cref="User.PrivatePropertiesInstances">private</see> or
        /// <see cref="User.PublicPropertiesInstances">public</see> partition.</param>
        /// <param name="context">The <see cref="SecurityDataContext"/> context.</param>
        public static async Task SavePropertiesAsync(this User user, bool usePrivate, SecurityDataContext context)
        {
            user.ArgumentNotNull(nameof(user));
            context.ArgumentNotNull(nameof(context));

            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;
            try
            {
                // usePrivate selects which collection is flattened, and the same flag is passed to
                // the procedure as @isPrivateGroup.
                var dataProperties = usePrivate ? ToDataTable(user.PrivatePropertiesInstances) : ToDataTable(user.PublicPropertiesInstances);
                typeof(UserBehavior).Logger().Debug($"Saving properties for {user.Name}|isPrivate={usePrivate}|count={dataProperties.Rows.Count}");

                using (var command = context.Database.GetDbConnection().CreateCommand())
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandText = "[org].[spInsertUserProperties]";
                    // SqlParameter objects are built directly here, which ties this path to the
                    // SQL Server provider, unlike the CreateParameter calls elsewhere.
                    command.Parameters.Add(new SqlParameter("@currentUser", context.CurrentUserObjectId));
                    command.Parameters.Add(new SqlParameter("@userObjectId", user.ObjectId));
                    command.Parameters.Add(new SqlParameter("@isPrivateGroup", usePrivate ? 1 : 0));
                    command.Parameters.Add(new SqlParameter("@removeExisting", 1));
                    // Structured marks the DataTable as a table-valued parameter.
                    command.Parameters.Add(new SqlParameter("@dataProperties", dataProperties) { SqlDbType = SqlDbType.Structured });
                    // @groupObjectId is output only, so the procedure chooses the group id, and
                    // the id is read back after execution.
                    command.Parameters.Add(new SqlParameter("@groupObjectId", SqlDbType.UniqueIdentifier) { Direction = ParameterDirection.Output });

                    if (closeOnExit)
                    {
                        await context.Database.OpenConnectionAsync();
                        await context.Database.BeginTransactionAsync();
                    }

                    // Attaches the current transaction, as in SaveAsync.
                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();

                    await command.ExecuteNonQueryAsync();
                    if (usePrivate)
                    {
                        // Stores the returned group id on the matching property, or Guid.Empty
                        // when the value is null.
                        user.PrivatePropertiesId = command.Parameters["@groupObjectId"].Value?.To<Guid>() ?? Guid.Empty;
                    }
                    else
                    {
                        user.PublicPropertiesId = command.Parameters["@groupObjectId"].Value?.To<Guid>() ?? Guid.Empty;
                    }

                    // Commits only when this call began the transaction.
                    if (context.Database.CurrentTransaction != null & closeOnExit)
                    {
                        await context.Database.CurrentTransaction.CommitAsync();
                    }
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


        #region Implementation

        /// <summary>
        /// Builds the rows for the table-valued parameter. Columns added by name alone are typed as
        /// string, and SqlClient matches DataTable columns to the table type by position, so the
        /// column order matters.
        /// </summary>
        private static DataTable ToDataTable(this IEnumerable<IDataProperty> properties)
        {
            var dataProperties = new DataTable();
            dataProperties.Columns.Add("ObjectId");
            dataProperties.Columns.Add("Name");
            dataProperties.Columns.Add("SystemType");
            dataProperties.Columns.Add("ValueType");
            dataProperties.Columns.Add("Value");

            // A null collection returns the empty table with its columns, so callers can still
            // read Rows.Count.
            if (properties == null)
            {
                return dataProperties;
            }

            foreach (var property in properties)
            {
                var row = dataProperties.NewRow();

                // SystemType holds the ToString of the converted system type, and ValueType holds
                // the PropertyType enum cast to short.
                var systemType = PropertyTypeToSystemTypeConverter.ConvertToSystemType(property.PropertyType);

                row["ObjectId"] = property.ObjectId;
                row["Name"] = property.Name;
                row["SystemType"] = systemType.ToString();
                row["ValueType"] = (short)property.PropertyType;
                // Every value is sent as its string form, whatever its property type.
                row["Value"] = property.Value.To<string>();

                dataProperties.Rows.Add(row);
            }

            return dataProperties;
        }

        private static async Task SavePropertiesAsync(User user, DbCommand command, Guid currentUserObjectId)
        {
            var dataProperties = ToDataTable(user.PrivatePropertiesInstances);

            // Clear is needed because the command still holds the spInsertUser parameters from
            // SaveAsync.
            command.Parameters.Clear();
            if (dataProperties.Rows.Count > 0)
            {
                command.CommandType = CommandType.StoredProcedure;
                command.CommandText = "[org].[spInsertUserProperties]";
                command.Parameters.Add(new SqlParameter("@currentUser", currentUserObjectId));
                command.Parameters.Add(new SqlParameter("@userObjectId", user.ObjectId));
                command.Parameters.Add(new SqlParameter("@isPrivateGroup", 1));
                command.Parameters.Add(new SqlParameter("@removeExisting", 1));
                command.Parameters.Add(new SqlParameter("@dataProperties", dataProperties) { SqlDbType = SqlDbType.Structured });
                // InputOutput sends the existing group id, which may be null, and receives the id
                // the procedure ends up using.
                command.Parameters.Add(new SqlParameter("@groupObjectId", user.PrivatePropertiesId) { Direction = ParameterDirection.InputOutput });

                await command.ExecuteNonQueryAsync();
                // The user's id is overwritten only when the returned id differs from the current
                // one.
                var privatePropertiesId = command.Parameters["@groupObjectId"].Value.To<Guid>();
                if (privatePropertiesId != user.PrivatePropertiesId)
                {
                    user.PrivatePropertiesId = privatePropertiesId;
                }
            }
            else
            {
                // A null id or Guid.Empty means no group is stored, so no delete runs. After a
                // delete, the id itself stays on the user.
                if (user.PrivatePropertiesId != null)
                {
                    var previous = user.PrivatePropertiesId.GetValueOrDefault();
                    if (previous != Guid.Empty)
                    {
                        command.CommandType = CommandType.Text;
                        // A parameterized text command removes every property row that references
                        // the previous group id.
                        command.CommandText = "DELETE FROM [org].[Properties] WHERE [ReferenceObjectId] = @p1";
                        command.Parameters.Add(new SqlParameter("@p1", previous));

                        await command.ExecuteNonQueryAsync();
                    }
                }
            }

            // The second pass repeats the same steps for the public collection.
            dataProperties = ToDataTable(user.PublicPropertiesInstances);

            // Clears the private pass's parameters so they do not carry over to the public pass.
            command.Parameters.Clear();
            if (dataProperties.Rows.Count > 0)
            {
                command.CommandType = CommandType.StoredProcedure;
                command.CommandText = "[org].[spInsertUserProperties]";
                command.Parameters.Add(new SqlParameter("@currentUser", currentUserObjectId));
                command.Parameters.Add(new SqlParameter("@userObjectId", user.ObjectId));
                // The type and value are set separately because new SqlParameter(name, 0) would
                // resolve to the SqlDbType overload, since the literal 0 converts implicitly to an
                // enum.
                command.Parameters.Add(new SqlParameter("@isPrivateGroup", SqlDbType.Int) { Value = 0 });
                command.Parameters.Add(new SqlParameter("@removeExisting", 1));
                command.Parameters.Add(new SqlParameter("@dataProperties", dataProperties) { SqlDbType = SqlDbType.Structured });
                // Sends the current public group id, and the procedure returns the id it used.
                command.Parameters.Add(new SqlParameter("@groupObjectId", user.PublicPropertiesId) { Direction = ParameterDirection.InputOutput });

                await command.ExecuteNonQueryAsync();

                // As in the private pass, the id is written back only when it changed.
                var publicPropertiesId = command.Parameters["@groupObjectId"].Value.To<Guid>();
                if (publicPropertiesId != user.PublicPropertiesId)
                {
                    user.PublicPropertiesId = publicPropertiesId;
                }

            }
            else
            {
                // Handles an empty public collection the same way as the private pass: rows are
                // deleted only for a stored, non-empty group id.
                if (user.PublicPropertiesId != null)
                {
                    var previous = user.PublicPropertiesId.GetValueOrDefault();
                    if (previous != Guid.Empty)
                    {
                        command.CommandType = CommandType.Text;
                        command.CommandText = "DELETE FROM [org].[Properties] WHERE [ReferenceObjectId] = @p1";
                        command.Parameters.Add(new SqlParameter("@p1", previous));

                        await command.ExecuteNonQueryAsync();
                    }
                }
            }
        }
        #endregion
    }
}
