/*
 * Extends the shared data context with the security model: users, permissions,
 * permission-to-permission map rows and user-permission links, all mapped to tables in the org
 * schema. Reads go mostly through untracked EF Core queries. User permission lists, sub-permission
 * deletion and access checks run raw commands against stored procedures and SQL functions on the
 * context's own connection. Those raw paths share one pattern: open the connection only if it was
 * not already open, join the current transaction if there is one, and close only what they opened.
 * Saves first pass CanSave, then saves and drops dispatch by runtime type to extension methods,
 * falling back to the base context.
 */
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage;
using Microsoft.EntityFrameworkCore.SqlServer;
using System;
using System.Data;
using System.Data.Common;
using Microsoft.Data.SqlClient;
using System.Linq;
using log4net;
using System.Threading.Tasks;
using TB.ComponentModel;
using System.Collections.Generic;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Security.Data;
using braraVio.Security.Shared.SqlProvider.Behaviors;
using braraVio.Data.SqlProvider;
using braraVio.Data.SqlProvider.Extensions;
using IPermission = braraVio.Data.Contracts.IPermission;
using IUser = braraVio.Data.Contracts.Entity.IUser;

namespace braraVio.Security.Shared.SqlProvider
{
    public class SecurityDataContext : SharedDataContext
    {
        
        #region Permission data/operations

        /// <summary>Gets all Permissions instances</summary>
        /// <value>An IEnumerable&lt;IPermission&gt;</value>
        public IEnumerable<IPermission> AllPermissions => Permissions.Include(i => i.Translations).ToList();

        /// <summary>
        /// Backs the permission queries in this context: the Find and FindByName overrides, GetList
        /// and GetPermission all read from it. The interface-typed views nearby are plain casts of
        /// this same set.
        /// </summary>
        public DbSet<Data.Permission> Permissions { get; set; }
        
        /// <summary>Gets the collection of permissions</summary>
        /// <value>An IQueryable&lt;IPermission&gt;</value>
        public IQueryable<IPermission> PermissionsReadonly => (IQueryable<IPermission>)Permissions;
        
        /// <summary>
        /// Rows that link an owner permission to one of its sub-permissions. The model keys them by
        /// the owner and permission id pair. DropSubPermissions deletes from the same table with
        /// raw SQL.
        /// </summary>
        public DbSet<PermissionsMap> PermissionsMaps { get; set; }

        /// <summary>
        /// Links users to permissions, keyed in the model by the user and permission id pair.
        /// </summary>
        public DbSet<UserPermission> UserPermissions { get; set; }

        #endregion

        #region User data/operations

        /// <summary>
        /// ValidatePermissionForUserAsync uses this set to confirm that a user exists before it
        /// asks the database for permission ids.
        /// </summary>
        public DbSet<Data.User> Users { get; set; }

        /// <summary>Gets the collection of users</summary>
        /// <value>An IQueryable&lt;IUser&gt;</value>
        public IQueryable<IUser> UsersReadonly => (IQueryable<IUser>)Users;

        #endregion

        #region Context validation

        /// <summary>
        /// Three gates, in order. Anything that is not an IDataEntityBase is refused. Next, the
        /// current user must hold write access to the entity's ObjectId. Only then does the type
        /// decide: the five security types are accepted outright, and every other entity falls
        /// through to the base rule. Example: a permission the current user may not write returns
        /// false at the access check, before the switch is reached.
        /// </summary>
        public override bool CanSave<T>(T element)
        {
            if (!(element is IDataEntityBase entity))
            {
                return false;
            }

            if (!ValidateAccessPermission(CurrentUserObjectId, entity.ObjectId,
                AccessMode.Write))
            {
                return false;
            }

            return entity switch
            {
                IPermission _ => true,
                IUser _ => true,
                PermissionsMap _ => true,
                UserPermission _ => true,
                IPropertyGroup _ => true,
                _ => base.CanSave(element)
            };
        }

        #endregion

        /// <summary>
        /// Builds a new permission in memory, optionally attaches one translation, and saves it
        /// through PermissionBehavior.SaveAsync directly rather than through this context's
        /// SaveAsync dispatch. The returned object is the same instance that was handed to the
        /// save.
        /// </summary>
        public async Task<IPermission> CreatePermissionAsync(string permissionName, string translatedName, string translationCulture)
        {
            var permission = new Data.Permission
            {
                Name = permissionName
            };

            // The culture and the text must both be non-empty. If either is null or empty, the
            // permission is saved with no translation: translatedName "Read" with a null culture
            // adds nothing.
            if (!string.IsNullOrEmpty(translatedName) && !string.IsNullOrEmpty(translationCulture))
            {
                permission.AddTranslation(translationCulture, translatedName);
            }

            await PermissionBehavior.SaveAsync(permission, this);

            return permission;
        }

        /// <summary>
        /// Routes a delete by runtime type. Each security type goes to its own DropAsync extension
        /// with the table it lives in, and the UserPermission overload takes no name. Anything else
        /// goes to the base drop with false as its second argument. Case order matters if a type
        /// implements several of these interfaces: IPermission is tested before IUser.
        /// </summary>
        public async Task DropAsync<T>(T element)
        {
            switch (element)
            {
                case IPermission permission:
                    await permission.DropAsync("Permissions", this);
                    break;
                case PermissionsMap map:
                    await map.DropAsync("PermissionsMap", this);
                    break;
                case UserPermission up:
                    await up.DropAsync(this);
                    break;
                case IUser user:
                    await user.DropAsync("Users", this);
                    break;
                default:
                    await base.DropAsync(element, false);
                    break;
            }
        }

        /// <summary>
        /// Throws an InvalidOperationException with no message when CanSave rejects the permission,
        /// which includes the case where the current user lacks write access to it. Otherwise the
        /// whole update is left to PermissionBehavior.
        /// </summary>
        public async Task UpdateSubPermissions(IPermission permission)
        {
            if (!CanSave(permission))
            {
                throw new InvalidOperationException();
            }

            await PermissionBehavior.UpdateSubPermissionsAsync(permission, this);
        }

        /// <summary>
        /// Deletes, in one statement, the map rows that link this permission as owner to each of
        /// its current sub-permissions. The permissions themselves stay in place. It uses the same
        /// CanSave gate as UpdateSubPermissions.
        /// </summary>
        public async Task DropSubPermissions(IPermission permission)
        {
            if (!CanSave(permission))
            {
                throw new InvalidOperationException();
            }

            // The sub-permission ids travel as one DataTable, so the whole set reaches the server
            // in a single round trip. The IN subquery reads its ObjectId column.
            var subRightsIds = PermissionBehavior.SubPermissionsAsDataTable(permission);
            // Records whether this method owns the connection. Only in that case does it open the
            // connection, begin and finish its own transaction, and close it again. A caller that
            // opened the connection keeps control of both the connection and its transaction.
            var closeOnExit = Database.GetDbConnection().State != ConnectionState.Open;

            try
            {
                using DbCommand command = Database.GetDbConnection().CreateCommand();

                command.CommandType = CommandType.Text;
                command.CommandText = "DELETE FROM [org].[PermissionsMap] WHERE [OwnerObjectId] = @owner AND [PermissionObjectId] IN ( SELECT [ObjectId] FROM @subIds )";
                command.Parameters.Add(new SqlParameter("@owner", permission.ObjectId));
                // Structured marks the DataTable as a table-valued parameter rather than a scalar
                // value.
                command.Parameters.Add(new SqlParameter("@subIds", subRightsIds) { SqlDbType = SqlDbType.Structured });

                if (closeOnExit)
                {
                    await Database.OpenConnectionAsync();
                    await Database.BeginTransactionAsync();
                }

                // SqlClient refuses to run a command on a connection with a pending local
                // transaction unless the command is enlisted in it. So the current transaction,
                // whether begun just above or by the caller, is attached here. With no transaction
                // the value is null and the statement runs on its own.
                command.Transaction = Database.CurrentTransaction?.GetDbTransaction();

                await command.ExecuteNonQueryAsync();

                // Commits only the transaction this method began. A caller's transaction is left
                // open for the caller to commit.
                if (closeOnExit && (Database.CurrentTransaction != null))
                {
                    await Database.CurrentTransaction.CommitAsync();
                }
            }
            catch (Exception ex)
            {
                // Rolls back only its own transaction, then logs and rethrows. A caller-owned
                // transaction therefore survives, and the caller decides what to do with it.
                if (closeOnExit && (Database.CurrentTransaction != null))
                {
                    await Database.CurrentTransaction.RollbackAsync();
                }

                _logger.Error(ex);

                throw;
            }
            finally
            {
                // Closing in finally returns the connection to the closed state it was found in,
                // whether the delete succeeded or failed.
                if (closeOnExit)
                {
                    await Database.CloseConnectionAsync();
                }
            }
        }

        /// <summary>
        /// IsAssignableFrom(typeof(Data.Permission)) is true when T is Data.Permission or any base
        /// type or interface of it. So Find&lt;IPermission&gt;, and also Find&lt;object&gt;, read
        /// the Permissions table, while Find&lt;IUser&gt; goes to the base. The result is
        /// untracked, and an unknown id gives null.
        /// </summary>
        public override T Find<T>(Guid objectId)
        {
            return typeof(T).IsAssignableFrom(typeof(Data.Permission))
                ? (T)(object)Permissions.AsNoTracking().FirstOrDefault(p => p.ObjectId == objectId)
                : base.Find<T>(objectId);
        }

        /// <summary>
        /// Async twin of Find with the same type test; an unknown id gives null.
        /// </summary>
        public override async Task<T> FindAsync<T>(Guid objectId)
        {
            return typeof(T).IsAssignableFrom(typeof(Data.Permission))
                ? (T)(object)await Permissions.AsNoTracking().FirstOrDefaultAsync(p => p.ObjectId == objectId)
                : await base.FindAsync<T>(objectId);
        }

        /// <summary>
        /// Name is compared in SQL, so case sensitivity follows the column's collation. If several
        /// permissions shared a name, the first row returned would win.
        /// </summary>
        public override T FindByName<T>(string name)
        {
            return typeof(T).IsAssignableFrom(typeof(Data.Permission))
                ? (T)(object)Permissions.AsNoTracking().FirstOrDefault(p => p.Name == name)
                : base.FindByName<T>(name);
        }

        /// <summary>
        /// Async twin of FindByName with the same type test and name match.
        /// </summary>
        public override async Task<T> FindByNameAsync<T>(string name)
        {
            return typeof(T).IsAssignableFrom(typeof(Data.Permission))
                ? (T)(object)await Permissions.AsNoTracking().FirstOrDefaultAsync(p => p.Name == name)
                : await base.FindByNameAsync<T>(name);
        }

        public IEnumerable<IPermission> GetPermissionsForUser(Guid userObjectId, bool effective = false)
        {
            // Opens the connection only if it was not open and closes it only in that case, so a
            // caller's open connection stays as it was. No transaction is begun here.
            var closeOnExit = Database.GetDbConnection().State != ConnectionState.Open;

            try
            {
                using var cmd = Database.GetDbConnection().CreateCommand();

                cmd.CommandType = CommandType.StoredProcedure;
                cmd.CommandText = "[org].[spGetUserPermissionsByObjectId]";
                cmd.Parameters.Add(cmd.CreateParameter("@objectId", userObjectId));
                cmd.Parameters.Add(cmd.CreateParameter("@all", effective));

                if (closeOnExit)
                {
                    Database.OpenConnection();
                }

                // Joins the caller's transaction when one exists, because SqlClient requires
                // commands on a connection with a pending transaction to be enlisted in it.
                if (Database.CurrentTransaction != null)
                {
                    cmd.Transaction = Database.CurrentTransaction.GetDbTransaction();
                }

                using var reader = cmd.ExecuteReader();

                // With no rows, the shared empty array is returned instead of a new list.
                if (!reader.HasRows)
                {
                    return Array.Empty<IPermission>();
                }

                var permissions = new List<IPermission>();

                while (reader.Read())
                {
                    var permission = new Data.Permission(
                        reader.GetGuid(reader.GetOrdinal("ObjectId")),
                        reader.GetString(reader.GetOrdinal("Name")))
                    {
                        // Each column is located by name with GetOrdinal, so the procedure's
                        // column order does not matter but the names must match. The CreatedBy and
                        // ModifiedBy columns fill the two ObjectId properties.
                        UniqueId = reader.GetInt32(reader.GetOrdinal("UniqueId")),
                        Comment = reader.IsDBNull(reader.GetOrdinal("Comment"))
                            ? null
                            : reader.GetString(reader.GetOrdinal("Comment")),
                        IsBuiltIn = reader.GetBoolean(reader.GetOrdinal("IsBuiltIn")),
                        WindowsSid = reader.IsDBNull(reader.GetOrdinal("WindowsSid"))
                            ? null
                            : reader.GetString(reader.GetOrdinal("WindowsSid")),
                        CreatedOn = reader.GetDateTime(reader.GetOrdinal("CreatedOn")),
                        CreatedByObjectId = reader.GetGuid(reader.GetOrdinal("CreatedBy")),
                        ModifiedOn = reader.IsDBNull(reader.GetOrdinal("ModifiedOn"))
                            ? (DateTime?)null
                            : reader.GetDateTime(reader.GetOrdinal("ModifiedOn")),
                        ModifiedByObjectId = reader.IsDBNull(reader.GetOrdinal("ModifiedBy"))
                            ? (Guid?)null
                            : reader.GetGuid(reader.GetOrdinal("ModifiedBy"))
                    };

                    permissions.Add(permission);
                }

                return permissions;
            }
            catch (Exception ex)
            {
                // Errors are logged and rethrown unchanged. The finally block still closes a
                // connection this method opened.
                _logger.Error(ex);

                throw;
            }
            finally
            {
                if (closeOnExit)
                {
                    Database.CloseConnection();
                }
            }
        }

        /// <summary>
        /// Async copy of GetPermissionsForUser. It uses the same procedure, parameters, connection
        /// handling, empty-result array and column mapping, with the async open, reader and close
        /// calls.
        /// </summary>
        public async Task<IEnumerable<IPermission>> GetPermissionsForUserAsync(Guid userObjectId,
            bool effective = false)
        {
            var closeOnExit = Database.GetDbConnection().State != ConnectionState.Open;

            try
            {
                using DbCommand command = Database.GetDbConnection().CreateCommand();

                command.CommandType = CommandType.StoredProcedure;
                command.CommandText = "[org].[spGetUserPermissionsByObjectId]";
                command.Parameters.Add(command.CreateParameter("@objectId", userObjectId));
                command.Parameters.Add(command.CreateParameter("@all", effective));

                if (closeOnExit)
                {
                    await Database.OpenConnectionAsync();
                }

                if (Database.CurrentTransaction != null)
                {
                    command.Transaction = Database.CurrentTransaction.GetDbTransaction();
                }

                using var reader = await command.ExecuteReaderAsync();

                if (!reader.HasRows)
                {
                    return Array.Empty<IPermission>();
                }

                var permissions = new List<IPermission>();

                while (await reader.ReadAsync())
                {
                    var permission = new Data.Permission(
                        reader.GetGuid(reader.GetOrdinal("ObjectId")),
                        reader.GetString(reader.GetOrdinal("Name")))
                    {
                        UniqueId = reader.GetInt32(reader.GetOrdinal("UniqueId")),
                        Comment = reader.IsDBNull(reader.GetOrdinal("Comment"))
                            ? null
                            : reader.GetString(reader.GetOrdinal("Comment")),
                        IsBuiltIn = reader.GetBoolean(reader.GetOrdinal("IsBuiltIn")),
                        WindowsSid = reader.IsDBNull(reader.GetOrdinal("WindowsSid"))
                            ? null
                            : reader.GetString(reader.GetOrdinal("WindowsSid")),
                        CreatedOn = reader.GetDateTime(reader.GetOrdinal("CreatedOn")),
                        CreatedByObjectId = reader.GetGuid(reader.GetOrdinal("CreatedBy")),
                        ModifiedOn = reader.IsDBNull(reader.GetOrdinal("ModifiedOn"))
                            ? (DateTime?)null
                            : reader.GetDateTime(reader.GetOrdinal("ModifiedOn")),
                        ModifiedByObjectId = reader.IsDBNull(reader.GetOrdinal("ModifiedBy"))
                            ? (Guid?)null
                            : reader.GetGuid(reader.GetOrdinal("ModifiedBy"))
                    };

                    permissions.Add(permission);
                }

                return permissions;
            }
            catch (Exception ex)
            {
                _logger.Error(ex);

                throw;
            }
            finally
            {
                if (closeOnExit)
                {
                    await Database.CloseConnectionAsync();
                }
            }
        }
        
        /// <summary>Returns a list of T</summary>
        public IEnumerable<T> GetList<T>(bool fullGraph = false)
        {
            // Chooses the set by whether T can hold the entity type. GetList<Data.User> and
            // GetList<IUser> take this branch; GetList<object> does not. Rows are cast to T at run
            // time.
            if (typeof(IUser).IsAssignableFrom(typeof(T)))
            {
                // The full graph adds the user's permission links and both the private and public
                // property rows. Either way the list is untracked and loaded at once.
                return fullGraph ?
                    Users.AsNoTracking().Include(i => (i as Data.User).UserPermissionInstances).Include(i => (i as Data.User).PrivatePropertiesInstances).Include(i => (i as Data.User).PublicPropertiesInstances).Cast<T>().ToList() :
                    Users.AsNoTracking().Cast<T>().ToList();
            }

            if (typeof(IPermission).IsAssignableFrom(typeof(T)))
            {
                // For permissions the full graph adds only the property group. Translations and
                // sub-permissions are not loaded here, which differs from GetListAsync.
                return fullGraph ?
                    Permissions.AsNoTracking().Include(i => (i as Data.Permission).PropertyGroupInstance).Cast<T>().ToList() :
                    Permissions.AsNoTracking().Cast<T>().ToList();
            }

            // A T matching neither interface yields null, not an empty sequence.
            return default;
        }

        /// <summary>
        /// Same type test as GetList, but the permission branch differs. It always includes
        /// translations, and its full graph adds the sub-permission map rows with the permission
        /// each points to, but not the property group.
        /// </summary>
        public async Task<IEnumerable<T>> GetListAsync<T>(bool fullGraph = false)
        {
            if (typeof(IUser).IsAssignableFrom(typeof(T)))
            {
                return fullGraph ?
                    await Users.AsNoTracking().Include(i => (i as Data.User).UserPermissionInstances).Include(i => (i as Data.User).PrivatePropertiesInstances).Include(i => (i as Data.User).PublicPropertiesInstances).Cast<T>().ToListAsync() :
                    await Users.AsNoTracking().Cast<T>().ToListAsync();

            }

            if (typeof(IPermission).IsAssignableFrom(typeof(T)))
            {
                return fullGraph ?
                    await Permissions.AsNoTracking().Include(i => i.Translations).Include(i => i.SubPermissionInstances).ThenInclude(ti => ti.PermissionInstance).Cast<T>().ToListAsync() :
                    await Permissions.AsNoTracking().Include(i => i.Translations).Cast<T>().ToListAsync();
            }

            // An unmatched T again gives null.
            return default;
        }

        /// <summary>
        /// Untracked lookup by id that always loads translations. The default full graph also loads
        /// each sub-permission map row with its target permission, plus the property group. The
        /// result is null when the id is unknown. The flag is tested negated here and directly in
        /// the async version, with the same outcome.
        /// </summary>
        public virtual IPermission GetPermission(Guid objectId, bool fullGraph = true)
        {
            return !fullGraph ?
                Permissions.AsNoTracking().Include(i => i.Translations).FirstOrDefault(p => p.ObjectId == objectId) :
                Permissions.AsNoTracking().Include(i => i.Translations).Include(i => i.SubPermissionInstances).ThenInclude(ti => ti.PermissionInstance).Include(i => i.PropertyGroupInstance).FirstOrDefault(p => p.ObjectId == objectId);
        }

        public virtual async Task<IPermission> GetPermissionAsync(Guid objectId, bool fullGraph = true)
        {
            return fullGraph ?
                await Permissions.AsNoTracking().Include(i => i.Translations).Include(i => i.SubPermissionInstances).ThenInclude(ti => ti.PermissionInstance).Include(i => i.PropertyGroupInstance).FirstOrDefaultAsync(p => p.ObjectId == objectId) :
                await Permissions.AsNoTracking().Include(i => i.Translations).FirstOrDefaultAsync(p => p.ObjectId == objectId);
        }
        
        public virtual IEnumerable<IPermission> GetEffectivePermissionsForUser(Guid userObjectId)
        {
            const string spGetPermissionsForUser = "[org].[spGetUserPermissionsByObjectId]";

            var closeOnExit = Database.GetDbConnection().State != ConnectionState.Open;

            try
            {
                using var cmd = Database.GetDbConnection().CreateCommand();

                cmd.CommandType = CommandType.StoredProcedure;
                cmd.CommandText = spGetPermissionsForUser;
                // @all is sent as the integer 1 through SqlParameter. The other methods pass the
                // bool effective through CreateParameter instead.
                cmd.Parameters.Add(new SqlParameter("@objectId", userObjectId));
                cmd.Parameters.Add(new SqlParameter("@all", 1));

                // When this method opens the connection it also begins a transaction and enlists
                // the command in it. Otherwise it joins whatever transaction the caller has, or
                // none.
                if (closeOnExit)
                {
                    Database.OpenConnection();
                    Database.BeginTransaction();
                }

                cmd.Transaction = Database.CurrentTransaction?.GetDbTransaction();

                using var reader = cmd.ExecuteReader();
                var results = new List<IPermission>();

                // Unlike GetPermissionsForUser, no rows gives an empty List rather than the shared
                // empty array.
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        var data = new Data.Permission();
                        data.FromDbReader(reader);
                        results.Add(data);
                    }
                }

                return results;
            }
            catch (Exception ex)
            {
                _logger.Error(ex);
                throw;
            }
            finally
            {
                if (closeOnExit)
                {
                    Database.CloseConnection();
                }
            }
        }

        /// <summary>
        /// Async copy of GetEffectivePermissionsForUser with the same parameters and the same
        /// connection and transaction handling. Rows are filled through FromDbReaderAsync.
        /// </summary>
        public virtual async Task<IEnumerable<IPermission>> GetEffectivePermissionsForUserAsync(Guid userObjectId)
        {
            const string spGetPermissionsForUser = "[org].[spGetUserPermissionsByObjectId]";

            var closeOnExit = Database.GetDbConnection().State != ConnectionState.Open;

            try
            {
                using DbCommand command = Database.GetDbConnection().CreateCommand();

                command.CommandType = CommandType.StoredProcedure;
                command.CommandText = spGetPermissionsForUser;
                command.Parameters.Add(new SqlParameter("@objectId", userObjectId));
                command.Parameters.Add(new SqlParameter("@all", 1));

                if (closeOnExit)
                {
                    await Database.OpenConnectionAsync();
                    await Database.BeginTransactionAsync();
                }

                command.Transaction = Database.CurrentTransaction?.GetDbTransaction();

                using var reader = await command.ExecuteReaderAsync();
                var results = new List<IPermission>();

                if (reader.HasRows)
                {
                    while (await reader.ReadAsync())
                    {
                        var data = new Data.Permission();
                        await data.FromDbReaderAsync(reader);
                        results.Add(data);
                    }
                }

                return results;
            }
            catch (Exception ex)
            {
                _logger.Error(ex);
                throw;
            }
            finally
            {
                if (closeOnExit)
                {
                    await Database.CloseConnectionAsync();
                }
            }
        }

        /// <summary>
        /// Checks CanSave first. The error message uses the compile-time T, so a call typed as
        /// IPermission names the interface, not the runtime class.
        /// </summary>
        public override async Task SaveAsync<T>(T element, params object[] args)
        {
            if (!CanSave(element))
            {
                throw new InvalidOperationException(
                    $"Element of type '{typeof(T).Namespace}.{typeof(T).Name}' cannot be saved by the context");
            }

            // Dispatch is on the runtime type, tested top to bottom. Each security type saves
            // through its own SaveAsync extension, and args reach only the base save.
            switch (element)
            {
                case IPermission p:
                    await p.SaveAsync(this);
                    break;
                case PermissionsMap pm:
                    await pm.SaveAsync(this);
                    break;
                case UserPermission pu:
                    await pu.SaveAsync(this);
                    break;
                case IUser u:
                    await u.SaveAsync(this);
                    break;
                case IPropertyGroup pg:
                    await pg.SaveAsync(this);
                    break;
                default:
                    await base.SaveAsync(element, args);
                    break;
            }
        }

        /// <summary>
        /// Accepts either a permission name or a permission id written as a Guid string. A string
        /// that parses as a Guid is always treated as an id and never looked up as a name. An
        /// unknown name gives false without reading the user's permissions.
        /// </summary>
        public async Task<bool> ValidatePermissionForUserAsync(Guid userObjectId, string name)
        {
            if (Guid.TryParse(name, out var permissionObjectId))
            {
                return await ValidatePermissionForUserAsync(userObjectId, permissionObjectId);
            }

            var permission = await Permissions.FirstOrDefaultAsync(p => p.Name == name);

            return permission != null && await ValidatePermissionForUserAsync(userObjectId, permission.ObjectId);
        }

        /// <summary>
        /// Returns true only if the user exists and the id is among those the SQL function returns
        /// for that user. DbSet.FindAsync answers from tracked entities before it queries the
        /// database.
        /// </summary>
        public async Task<bool> ValidatePermissionForUserAsync(Guid userObjectId,
            Guid permissionObjectId)
        {
            if (await Users.FindAsync(userObjectId) == null)
            {
                return false;
            }

            var connectionClosed = Database.GetDbConnection().State != ConnectionState.Open;

            try
            {
                using DbCommand command = Database.GetDbConnection().CreateCommand();

                command.CommandType = CommandType.Text;
                // The function's first column is read as a permission Guid. Every row is collected
                // and then searched, so the work grows with the number of permissions the user
                // has.
                command.CommandText =
                    "SELECT * FROM [org].[fnGetPermissionIdsForUser] ( @userObjectId )";
                command.Parameters.Add(new SqlParameter("@userObjectId", userObjectId));

                command.Transaction = Database.CurrentTransaction?.GetDbTransaction();

                if (connectionClosed)
                {
                    await Database.OpenConnectionAsync();
                }

                using var reader = await command.ExecuteReaderAsync();

                var permissions = new List<Guid>();

                // No rows means the user holds no permission, so the answer is false.
                if (!reader.HasRows)
                {
                    return false;
                }

                while (await reader.ReadAsync())
                {
                    permissions.Add(reader.GetGuid(0));
                }

                return permissions.Any(p => p == permissionObjectId);
            }
            catch (Exception ex)
            {
                // No transaction is begun here, so the caller's one is left to the caller. Any
                // failure reports false instead of throwing. A database error therefore reads as
                // permission denied.
                _logger.Error(ex);

                return false;
            }
            finally
            {
                if (connectionClosed)
                {
                    await Database.CloseConnectionAsync();
                }
            }
        }

        /// <summary>
        /// Asks the database scalar function whether the user may read the field and converts the
        /// single result to bool with the To extension. OnModelCreating also registers this method
        /// as a database function, so a call inside a LINQ query is translated to SQL. Called
        /// directly, it runs this command.
        /// </summary>
        public bool UserCanReadField(Guid userObjectId, Guid fieldObjectId)
        {
            var connection = Database.GetDbConnection();
            // Only the Closed state triggers an open and close here, whereas the other methods
            // test for any state other than Open.
            var closeOnExit = connection.State == ConnectionState.Closed;

            try
            {
                using var command = connection.CreateCommand();

                command.CommandType = CommandType.Text;
                command.CommandText = "SELECT [org].[fnUserCanReadField]( @userObjectId, @fieldObjectId )";
                command.Parameters.Add(new SqlParameter("@userObjectId", userObjectId));
                command.Parameters.Add(new SqlParameter("@fieldObjectId", fieldObjectId));
                command.Transaction = Database.CurrentTransaction?.GetDbTransaction();

                if (closeOnExit)
                {
                    connection.Open();
                }

                // There is no catch block, so database errors reach the caller without being
                // logged.
                return command.ExecuteScalar().To<bool>();
            }
            finally
            {
                if (closeOnExit)
                {
                    connection.Close();
                }
            }
        }

        /// <summary>
        /// Logs under the SharedDataContext type rather than this class, so entries from this
        /// context appear under the base logger's name.
        /// </summary>
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(SharedDataContext));

        #region Constructors

        /// <summary>
        /// Forwards the connection string to the shared context.
        /// </summary>
        public SecurityDataContext(string connectionString)
            : base(connectionString)
        {
        }

        /// <summary>
        /// Same as above, but also passes a user object id to the base context.
        /// </summary>
        public SecurityDataContext(string connectionString, Guid userObjectId)
            : base(connectionString, userObjectId)
        {
        }

        #endregion

        #region Model Configuration

        /// <summary>
        /// Runs the shared model configuration first, then maps the four security entities to the
        /// org schema. HasField points each property at its backing field, so EF reads and writes
        /// the field directly instead of going through the property. Members with no column are
        /// excluded with Ignore.
        /// </summary>
        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            base.OnModelCreating(modelBuilder);

            //
            // org.User configuration
            //
            modelBuilder.Entity<Data.User>().ToTable("Users", "org");
            // ObjectId is the key, and it is the principal for the user's permission links.
            modelBuilder.Entity<Data.User>().HasKey(k => k.ObjectId);

            modelBuilder.Entity<Data.User>().Property(p => p.ObjectId)
                .HasField("_objectId");
            
            // Generated by the database on insert and update, so EF never writes UniqueId and
            // reads it back after a save. CreatedBy below is configured the same way.
            modelBuilder.Entity<Data.User>().Property(p => p.UniqueId).HasField("_uniqueId")
                .ValueGeneratedOnAddOrUpdate();

            modelBuilder.Entity<Data.User>().Property(p => p.Name)
                .HasField("_name");

            modelBuilder.Entity<Data.User>().Property(p => p.CreatedByObjectId)
                .HasField("_createdByObjectId").HasColumnName("CreatedBy")
                .ValueGeneratedOnAddOrUpdate();

            // Writes the value unchanged. On read it keeps the ticks but labels the kind Utc, so a
            // stored 08:30 comes back as 08:30 UTC with no time-zone shift.
            modelBuilder.Entity<Data.User>().Property(p => p.CreatedOn)
                .HasField("_createdOn")
                .HasConversion(v => v,
                    v => new DateTime(v.Ticks, DateTimeKind.Utc));

            modelBuilder.Entity<Data.User>().Property(p => p.ModifiedByObjectId)
                .HasField("_modifiedByObjectId").HasColumnName("ModifiedBy");

            // Non-null values read back are tagged Utc without changing their ticks, in the same
            // way as CreatedOn.
            modelBuilder.Entity<Data.User>().Property(p => p.ModifiedOn)
                .HasField("_modifiedOn")
                .HasConversion(v => v,
                    v => DateTime.SpecifyKind(v ?? DateTime.MinValue, DateTimeKind.Utc));

            // AdminMode is stored as a 16-bit integer column and converted back on read.
            modelBuilder.Entity<Data.User>().Property(p => p.AdminMode).HasField("_adminMode")
                .HasConversion<Int16>();
            modelBuilder.Entity<Data.User>().Property(p => p.CanChangePassword).HasField("_canChangePassword");
            modelBuilder.Entity<Data.User>().Property(p => p.Comment).HasField("_comment");
            modelBuilder.Entity<Data.User>().Property(p => p.IsBuiltIn).HasField("_isBuiltIn");
            modelBuilder.Entity<Data.User>().Property(p => p.IsLocked).HasField("_isLocked");
            modelBuilder.Entity<Data.User>().Property(p => p.IsRetired).HasField("_isRetired");
            modelBuilder.Entity<Data.User>().Property(p => p.LockReason).HasField("_lockReason");
            modelBuilder.Entity<Data.User>().Property(p => p.MustChangePassword).HasField("_mustChangePassword");
            modelBuilder.Entity<Data.User>().Property(p => p.Password).HasField("_password");
            modelBuilder.Entity<Data.User>().Property(p => p.PrivatePropertiesId).HasField("_privatePropertiesId");
            modelBuilder.Entity<Data.User>().Property(p => p.PublicPropertiesId).HasField("_publicPropertiesId");
            modelBuilder.Entity<Data.User>().Property(p => p.WindowsName).HasField("_windowsName");
            modelBuilder.Entity<Data.User>().Property(p => p.WindowsSid).HasField("_windowsSid");

            // Each UserPermission row points back to its user through UserObjectId.
            modelBuilder.Entity<Data.User>()
                .HasMany(m => m.UserPermissionInstances)
                .WithOne(o => o.UserInstance)
                .HasForeignKey(fk => fk.UserObjectId)
                .HasPrincipalKey(pk => pk.ObjectId);

            // Private and public property rows both join on ReferenceObjectId. They are told apart
            // by which user id they match, PrivatePropertiesId or PublicPropertiesId, each acting
            // as an alternate principal key.
            modelBuilder.Entity<Data.User>()
                .HasMany(o => o.PrivatePropertiesInstances)
                .WithOne()
                .HasForeignKey(fk => fk.ReferenceObjectId)
                .HasPrincipalKey(pk => pk.PrivatePropertiesId);

            modelBuilder.Entity<Data.User>()
                .HasMany(o => o.PublicPropertiesInstances)
                .WithOne()
                .HasForeignKey(fk => fk.ReferenceObjectId)
                .HasPrincipalKey(pk => pk.PublicPropertiesId);

            // These members get no columns.
            modelBuilder.Entity<Data.User>().Ignore(p => p.IsEntryTracked);
            modelBuilder.Entity<Data.User>().Ignore(p => p.IsModified);
            modelBuilder.Entity<Data.User>().Ignore(p => p.Creator);
            modelBuilder.Entity<Data.User>().Ignore(p => p.Modifier);
            modelBuilder.Entity<Data.User>().Ignore(p => p.ImageKey);
            modelBuilder.Entity<Data.User>().Ignore(p => p.CurrentWorkspaceId);
            modelBuilder.Entity<Data.User>().Ignore(p => p.MobileWorkspaceId);

            //
            // org.Permission configuration
            //
            modelBuilder.Entity<Data.Permission>().ToTable("Permissions", "org");
            modelBuilder.Entity<Data.Permission>().HasKey(k => k.ObjectId);

            modelBuilder.Entity<Data.Permission>().Property(p => p.ObjectId).HasField("_objectId");

            modelBuilder.Entity<Data.Permission>().Property(p => p.UniqueId)
                .HasField("_uniqueId").ValueGeneratedOnAddOrUpdate();

            modelBuilder.Entity<Data.Permission>().Property(p => p.Name).HasField("_name");

            modelBuilder.Entity<Data.Permission>().Property(p => p.CreatedByObjectId)
                .HasField("_createdByObjectId").HasColumnName("CreatedBy")
                .ValueGeneratedOnAddOrUpdate();

            modelBuilder.Entity<Data.Permission>().Property(p => p.CreatedOn)
                .HasField("_createdOn")
                .HasConversion(v => v,
                    v => new DateTime(v.Ticks, DateTimeKind.Utc));

            modelBuilder.Entity<Data.Permission>().Property(p => p.ModifiedByObjectId)
                .HasField("_modifiedByObjectId").HasColumnName("ModifiedBy");

            modelBuilder.Entity<Data.Permission>().Property(p => p.ModifiedOn)
                .HasField("_modifiedOn")
                .HasConversion(v => v,
                    v => DateTime.SpecifyKind(v ?? DateTime.MinValue, DateTimeKind.Utc));

            modelBuilder.Entity<Data.Permission>().Property(p => p.Comment).HasField("_comment");
            modelBuilder.Entity<Data.Permission>().Property(p => p.IsBuiltIn).HasField("_isBuiltIn");
            modelBuilder.Entity<Data.Permission>().Property(p => p.WindowsSid).HasField("_windowsSid");

            // The optional property group shares the permission's own ObjectId, which serves as
            // the foreign key. A group belongs to a permission only if a group row carries that
            // same id.
            modelBuilder.Entity<Data.Permission>()
                .HasOne(o => o.PropertyGroupInstance)
                .WithMany()
                .HasForeignKey(fk => fk.ObjectId)
                .HasPrincipalKey(pk => pk.ObjectId)
                .IsRequired(false);

            // Translations link to the permission id through ReferenceObjectId. GetPermission and
            // GetListAsync include them.
            modelBuilder.Entity<Data.Permission>()
                .HasMany(m => m.Translations)
                .WithOne()
                .HasForeignKey(fk => fk.ReferenceObjectId)
                .HasPrincipalKey(pk => pk.ObjectId);

            // Map rows owned by this permission. The same relationship is also configured from the
            // PermissionsMap side below, through OwnerInstance.
            modelBuilder.Entity<Data.Permission>()
                .HasMany(m => m.SubPermissionInstances)
                .WithOne()
                .HasForeignKey(fk => fk.OwnerObjectId)
                .HasPrincipalKey(pk => pk.ObjectId)
                .IsRequired(false);

            modelBuilder.Entity<Data.Permission>().Ignore(p => p.IsEntryTracked);
            modelBuilder.Entity<Data.Permission>().Ignore(p => p.IsModified);
            modelBuilder.Entity<Data.Permission>().Ignore(p => p.Creator);
            modelBuilder.Entity<Data.Permission>().Ignore(p => p.Modifier);

            // None of these become columns or navigations. The mapped navigations are
            // SubPermissionInstances, Translations and PropertyGroupInstance.
            modelBuilder.Entity<Data.Permission>().Ignore(p => p.DisplayName);
            modelBuilder.Entity<Data.Permission>().Ignore(p => p.Permissions);
            modelBuilder.Entity<Data.Permission>().Ignore(p => p.Properties);
            modelBuilder.Entity<Data.Permission>().Ignore(p => p.PropertyGroup);
            modelBuilder.Entity<Data.Permission>().Ignore(p => p.Tenants);
            modelBuilder.Entity<Data.Permission>().Ignore(p => p.OwnerInstances);
            // PermissionUserInstances is ignored in the model, so GetList's full graph does not
            // load it.
            modelBuilder.Entity<Data.Permission>().Ignore(p => p.PermissionUserInstances);
            modelBuilder.Entity<Data.Permission>().Ignore(p => p.PermissionUsers);
            modelBuilder.Entity<Data.Permission>().Ignore(p => p.SubPermissions);
            modelBuilder.Entity<Data.Permission>().Ignore(p => p.Users);

            //
            // org.PermissionsMap configuration
            //
            modelBuilder.Entity<Data.PermissionsMap>().ToTable("PermissionsMap", "org");
            modelBuilder.Entity<Data.PermissionsMap>().HasKey(k => k.ObjectId);
            // The second HasKey replaces the first, so the key in force is the owner and
            // permission pair. A given permission can therefore be mapped under a given owner only
            // once.
            modelBuilder.Entity<Data.PermissionsMap>().HasKey(k => new { k.OwnerObjectId, k.PermissionObjectId });

            modelBuilder.Entity<Data.PermissionsMap>().Property(p => p.ObjectId).HasField("_objectId");

            modelBuilder.Entity<Data.PermissionsMap>().Property(p => p.UniqueId)
                .HasField("_uniqueId").ValueGeneratedOnAddOrUpdate();

            modelBuilder.Entity<Data.PermissionsMap>().Property(p => p.CreatedByObjectId)
                .HasField("_createdByObjectId").HasColumnName("CreatedBy")
                .ValueGeneratedOnAddOrUpdate();

            modelBuilder.Entity<Data.PermissionsMap>().Property(p => p.CreatedOn)
                .HasField("_createdOn")
                .HasConversion(v => v,
                    v => new DateTime(v.Ticks, DateTimeKind.Utc));

            modelBuilder.Entity<Data.PermissionsMap>().Property(p => p.OwnerObjectId).HasField("_ownerObjectId");
            modelBuilder.Entity<Data.PermissionsMap>().Property(p => p.PermissionObjectId).HasField("_permissionObjectId");
            
            // A map row belongs to its owner permission through OwnerObjectId, which fills that
            // owner's SubPermissionInstances. The PermissionInstance side below is what
            // GetPermission's ThenInclude loads.
            modelBuilder.Entity<Data.PermissionsMap>()
                .HasOne(o => o.OwnerInstance)
                .WithMany(m => m.SubPermissionInstances)
                .HasForeignKey(fk => fk.OwnerObjectId)
                .HasPrincipalKey(pk => pk.ObjectId);

            modelBuilder.Entity<Data.PermissionsMap>()
                .HasOne(o => o.PermissionInstance)
                .WithMany(m => m.OwnerInstances)
                .HasForeignKey(fk => fk.PermissionObjectId)
                .HasPrincipalKey(pk => pk.ObjectId);

            modelBuilder.Entity<Data.PermissionsMap>().Ignore(p => p.IsEntryTracked);
            modelBuilder.Entity<Data.PermissionsMap>().Ignore(p => p.IsModified);
            modelBuilder.Entity<Data.PermissionsMap>().Ignore(p => p.Creator);
            // Name has no column on map rows.
            modelBuilder.Entity<Data.PermissionsMap>().Ignore(i => i.Name);

            //
            // org.UserPermission configuration
            //
            modelBuilder.Entity<UserPermission>().ToTable("UserPermissions", "org");
            modelBuilder.Entity<UserPermission>().HasKey(k => k.ObjectId);
            // As with the map, the composite user and permission pair is the key in force, so each
            // user holds a given permission at most once.
            modelBuilder.Entity<UserPermission>().HasKey(k => new { k.UserObjectId, k.PermissionObjectId });

            modelBuilder.Entity<UserPermission>().Property(p => p.ObjectId).HasField("_objectId");

            modelBuilder.Entity<UserPermission>().Property(p => p.UniqueId).HasField("_uniqueId")
                .ValueGeneratedOnAddOrUpdate();

            modelBuilder.Entity<UserPermission>().Property(p => p.CreatedByObjectId)
                .HasField("_createdByObjectId").HasColumnName("CreatedBy")
                .ValueGeneratedOnAddOrUpdate();

            modelBuilder.Entity<UserPermission>().Property(p => p.CreatedOn)
                .HasField("_createdOn")
                .HasConversion(v => v,
                    v => new DateTime(v.Ticks, DateTimeKind.Utc));

            modelBuilder.Entity<UserPermission>().Property(p => p.PermissionObjectId).HasField("_permissionObjectId");
            modelBuilder.Entity<UserPermission>().Property(p => p.UserObjectId).HasField("_userObjectId");

            modelBuilder.Entity<UserPermission>().Ignore(p => p.IsEntryTracked);
            modelBuilder.Entity<UserPermission>().Ignore(p => p.IsModified);
            modelBuilder.Entity<UserPermission>().Ignore(p => p.Creator);
            modelBuilder.Entity<UserPermission>().Ignore(p => p.Name);

            //
            // DbFunctions
            //
            
            modelBuilder.HasDbFunction(
                typeof(SecurityDataContext).GetMethod("UserCanReadField"),
                UserCanReadField_BuilderAction);
        }

        /// <summary>
        /// Gives the mapped function its database name, which is the same function that
        /// UserCanReadField calls directly.
        /// </summary>
        private static void UserCanReadField_BuilderAction(
            Microsoft.EntityFrameworkCore.Metadata.Builders.DbFunctionBuilder function)
        {
            function.HasName("fnUserCanReadField");
        }
        #endregion
    }
}
