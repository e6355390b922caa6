/*
 * Copies users from a source organisation database, reached through the DbServer COM types, into
 * the target security store, together with their licenses, permissions, administrative access and
 * private and public properties. Initialize resolves the source ADMIN user, records its object id
 * and writes its properties through a SecurityDataContext opened on the base connection string.
 * ExecuteAsync walks the source users and, for each one, finds or creates the target user, saves
 * it, sets admin permission and access entries, gives new users the default password, assigns
 * licenses and exports properties. AssignPermissionsAsync is a separate pass that aligns each
 * target user's permissions with the source grants. Failures are logged and rethrown wrapped in
 * ExporterException.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Security;
using System.Text;
using System.Threading.Tasks;
using log4net;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Core.Exporter.ComponentModel;
using braraVio.Core.Interop.Extensions;
using braraVio.Core.MetadataExport.DataExtensions;
using braraVio.Core.MetadataExport.Diagnostics;
using braraVio.Core.MetadataExport.Properties;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Licensing.Contracts;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Public.Model;
using braraVio.Security.Contracts;
using braraVio.Security.Shared.SqlProvider;
using DbServer = braraVio.Interop.DbServer;
using SecurityData = braraVio.Security.Data;
using IPermission = braraVio.Data.Contracts.IPermission;

namespace braraVio.Core.MetadataExport.Controller
{
    public class UserExporter : ExporterBase2
    {
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(UserExporter));

        /// <summary>
        /// Cached service instances, filled on first use by the MetadataInstance and
        /// SecurityInstance properties below.
        /// </summary>
        private IMetadataContext _metadataInstance;
        private ISecurityContext _securityInstance;

        /// <summary>
        /// Stores the password later given to newly created users and whether the DEVELOPMENT
        /// account is exported; the connection string and source database go to the base class.
        /// </summary>
        public UserExporter(string targetConnectionString, DbServer.Database database, bool includeDeveloper, string defaultUserPassword)
            : base(targetConnectionString, database)
        {
            DefaultUserPassword = defaultUserPassword;
            IncludeDeveloper = includeDeveloper;
        }

        /// <summary>
        /// Set by Initialize from the source ADMIN user's Oid; it stays Guid.Empty until then.
        /// </summary>
        public Guid AdminUserObjectId { get; private set; }

        public string DefaultUserPassword { get; }

        public bool IncludeDeveloper { get; }

        /// <summary>
        /// Set by ExecuteAsync; when true, ExportUserPropertiesAsync raises an entry notification
        /// for each property it adds.
        /// </summary>
        private bool IsVerbose { get; set; }

        /// <summary>
        /// Resolves the metadata service from ComponentFactory on the first read and reuses it for
        /// the life of this exporter; SecurityInstance below does the same for the security
        /// service.
        /// </summary>
        private IMetadataContext MetadataInstance
        {
            get { return _metadataInstance ?? (_metadataInstance = ComponentFactory.GetService<IMetadataContext>()); }
        }

        private ISecurityContext SecurityInstance
        {
            get { return _securityInstance ?? (_securityInstance = ComponentFactory.GetService<ISecurityContext>()); }
        }

        /// <summary>
        /// Assigns the source user's active licenses, then its passive ones, to the target user. A
        /// source license is matched to a target license whose ShortName equals its Name. When none
        /// matches, a warning is logged and shown to the user, and that license is skipped, so an
        /// unmatched license does not stop the export. Any other failure is logged and rethrown as
        /// ExporterException.
        /// </summary>
        private async Task AssignLicensesAsync(DbServer.User ksUser, IUser ngUser)
        {
            _logger.Debug(string.Format("Assigning user {0} to licenses", ngUser.ObjectId));
            OnUserMessage(Resources.AssigningLicenses, UserMessageSeverity.Information);
            try
            {
                ILicensingContext licensingContext = ComponentFactory.GetService<ILicensingContext>();

                foreach (DbServer.License ksLicense in ksUser.get_Licenses(DbServer.OrgDbUserActivityEnum.orgDbUserActivityActive).Cast<DbServer.License>())
                {
                    string name = ksLicense.Name;
                    // FirstOrDefault takes the first match if several target licenses share a
                    // short name; the cast to IServerLicense throws if a license is of another
                    // type, which ends in the catch below.
                    ILicense license = ((ILicensingContextBase)licensingContext).AllLicenses.FirstOrDefault(p => ((IServerLicense)p).ShortName == name);
                    if (license == null)
                    {
                        string message = string.Concat(Resources.LicenseAssignment, " - ", string.Format(Resources.Warning_LicenseNotFound1, name));
                        _logger.Warn(message);
                        OnUserMessage(message, UserMessageSeverity.Information);
                        continue;
                    }
                    // The security context is passed as the context reference and the last
                    // argument is true in both loops; only the LicenseModel differs between active
                    // and passive.
                    await ((ILicensingContextBase)licensingContext).AssignLicenseAsync(license.ObjectId, ngUser.ObjectId, (IContextReference)SecurityInstance, LicenseModel.Active, true);
                }

                foreach (DbServer.License ksLicense in ksUser.get_Licenses(DbServer.OrgDbUserActivityEnum.orgDbUserActivityPassive).Cast<DbServer.License>())
                {
                    string name = ksLicense.Name;
                    ILicense license = ((ILicensingContextBase)licensingContext).AllLicenses.FirstOrDefault(p => ((IServerLicense)p).ShortName == name);
                    if (license == null)
                    {
                        string message = string.Concat(Resources.LicenseAssignment, " - ", string.Format(Resources.Warning_LicenseNotFound1, name));
                        _logger.Warn(message);
                        OnUserMessage(message, UserMessageSeverity.Information);
                        continue;
                    }
                    await ((ILicensingContextBase)licensingContext).AssignLicenseAsync(license.ObjectId, ngUser.ObjectId, (IContextReference)SecurityInstance, LicenseModel.Passive, true);
                }
            }
            catch (Exception ex)
            {
                _logger.Error(ex);
                throw new ExporterException(ex);
            }
        }

        /// <summary>
        /// Aligns each target user's permissions with the source grants. For each source user it
        /// takes the user's current target permissions as removal candidates. It assigns every
        /// granted permission the user lacks and strikes the ones already held from the candidate
        /// list. It does the same for the Administratoren permission when the source user has the
        /// database admin right, and finally drops whatever candidates are left. Users are matched
        /// by Oid; a missing target user or permission ends the whole pass with
        /// EntityNotFoundException wrapped in ExporterException.
        /// </summary>
        public async Task AssignPermissionsAsync()
        {
            _logger.Debug("Assigning permissions");
            int count = 0;
            try
            {
                DbServer.Users ksUsers = OrgDatabase.Users;
                int total = ksUsers.Count;
                OnNotifyProgress(0, total);

                foreach (object item in ksUsers)
                {
                    DbServer.User ksUser = item as DbServer.User;
                    // DEVELOPMENT is skipped here regardless of IncludeDeveloper, and non-user
                    // entries are skipped too; skipped users are not counted, so the final
                    // progress can stay below total.
                    if (ksUser == null || ksUser.Name.Equals("DEVELOPMENT", StringComparison.OrdinalIgnoreCase))
                    {
                        continue;
                    }

                    DbServer.GrantedPermissions ksPermissions = ksUser.get_Permissions(DbServer.OrgDbMemberPermissionsEnum.orgDbMemberPermissionsGranted);
                    bool isAdmin = (ksUser.AdminRights & DbServer.OrgDbAdminRightsEnum.ORGDB_ADMINRIGHTS_DATABASE) == DbServer.OrgDbAdminRightsEnum.ORGDB_ADMINRIGHTS_DATABASE;
                    // A user with no granted permissions and no database admin right is left
                    // untouched, so its existing target permissions are not dropped.
                    if (ksPermissions.Count == 0 && !isAdmin)
                    {
                        continue;
                    }

                    OnNotifyEntityExecuting(typeof(IUserPermissions), ksUser.Name, ksPermissions.Count);
                    Guid userObjectId = Guid.Parse(ksUser.Oid);

                    IUser ngUser = await SecurityInstance.SecurityDataFacade.GetUserAsync(userObjectId, true);
                    if (ngUser == null)
                    {
                        throw new EntityNotFoundException(userObjectId);
                    }

                    // Removal candidates: every permission the user holds now. Anything still in
                    // this list after the source grants are applied is dropped below.
                    List<IPermission> obsoletePermissions = (await SecurityInstance.GetUserPermissionsAsync(userObjectId)).ToList();

                    foreach (DbServer.Permission ksPermission in ksPermissions.OfType<DbServer.Permission>())
                    {
                        OnNotifyEntryExecuting(typeof(IUserPermissions), ksPermission.Name, 0);
                        Guid permissionObjectId = ksPermission.ObjectId();

                        IPermission permission = await SecurityInstance.GetPermissionAsync(permissionObjectId, false);
                        if (permission == null)
                        {
                            throw new EntityNotFoundException(permissionObjectId);
                        }

                        // Example: the source grants A and B, and the target holds B and C. A is
                        // assigned, B is removed from the candidate list, and C stays in it and is
                        // dropped at the end.
                        if (ngUser.PermissionsEffective.All(p => p.ObjectId != permissionObjectId))
                        {
                            await SecurityInstance.SecurityDataFacade.AssignUserPermissionAsync(userObjectId, permission.ObjectId);
                        }
                        else
                        {
                            IPermission existing = obsoletePermissions.FirstOrDefault(p => p.ObjectId == permissionObjectId);
                            if (existing != null)
                            {
                                obsoletePermissions.Remove(existing);
                            }
                        }

                        OnNotifyEntryExecuted(typeof(IUserPermissions), permission.Name, 0);
                    }

                    if (isAdmin)
                    {
                        // Looked up by its fixed name; if no permission has that name, the admin
                        // step is skipped without error.
                        IPermission adminPermission = await SecurityInstance.SecurityDataFacade.GetPermissionByNameAsync("Administratoren");
                        if (adminPermission != null)
                        {
                            if (ngUser.PermissionsEffective.All(p => p.ObjectId != adminPermission.ObjectId))
                            {
                                await SecurityInstance.SecurityDataFacade.AssignUserPermissionAsync(userObjectId, adminPermission.ObjectId);
                            }
                            else
                            {
                                IPermission existing = obsoletePermissions.FirstOrDefault(p => p.ObjectId == adminPermission.ObjectId);
                                if (existing != null)
                                {
                                    obsoletePermissions.Remove(existing);
                                }
                            }
                        }
                    }

                    // Runs after all grants are handled, so a permission that is still granted and
                    // was struck from the list is not dropped.
                    foreach (IPermission obsoletePermission in obsoletePermissions)
                    {
                        await SecurityInstance.SecurityDataFacade.DropUserPermissionAsync(ngUser.ObjectId, obsoletePermission.ObjectId);
                    }

                    count++;
                    OnNotifyProgress(count, total);
                }

                OnNotifyEntityExecuted(typeof(IUserPermissions), null, count);
            }
            catch (Exception ex)
            {
                _logger.Error(ex);
                throw new ExporterException(ex);
            }
        }

        /// <summary>
        /// Entry point for the user export; stores the verbosity flag used by property export, then
        /// returns the number of users processed.
        /// </summary>
        public async Task<int> ExecuteAsync(bool verbose)
        {
            _logger.Debug("Executing UserExporter");
            IsVerbose = verbose;
            try
            {
                return await ExportUsersAsync();
            }
            catch (Exception ex)
            {
                _logger.Error(ex);
                throw new ExporterException(ex);
            }
        }

        /// <summary>
        /// Synchronous property copy used for the ADMIN user during Initialize. Each source private
        /// and public property either overwrites the value of a same-named target property or is
        /// added to the target collection. The return value counts both updates and additions; for
        /// example, 2 private plus 3 public source properties return 5.
        /// </summary>
        public int ExportUserProperties(DbServer.User ksUser, IUser ngUser, SecurityDataContext context, bool builtIn = false)
        {
            OnNotifyEntityExecuting(typeof(IDataProperties), ngUser.Name, 0);
            _logger.Debug("Importing properties");
            try
            {
                int count = 0;

                DbServer.Properties ksProperties = ksUser.PrivateProperties;
                // Either source collection may be null or empty; both cases skip its loop.
                if (ksProperties != null && ksProperties.Count > 0)
                {
                    foreach (DbServer.Property ksProperty in ksProperties.Cast<DbServer.Property>())
                    {
                        OnNotifyEntryExecuting(typeof(IDataProperty), ksProperty.Name, 0);
                        // Names are compared with ordinal string equality, so properties that
                        // differ only in case are treated as different.
                        IDataProperty property = ngUser.PrivateProperties.FirstOrDefault(p => p.Name == ksProperty.Name);
                        if (property != null)
                        {
                            property.Value = ksProperty.Value;
                        }
                        else
                        {
                            ngUser.PrivateProperties.Add(ksProperty.Name, ksProperty.Value, false);
                        }
                        count++;
                        OnNotifyEntryExecuted(typeof(IDataProperty), ngUser.Name + "->" + ksProperty.Name, count);
                    }
                }

                ksProperties = ksUser.PublicProperties;
                if (ksProperties != null && ksProperties.Count > 0)
                {
                    foreach (DbServer.Property ksProperty in ksProperties.Cast<DbServer.Property>())
                    {
                        OnNotifyEntryExecuting(typeof(IDataProperty), ksProperty.Name, 0);
                        IDataProperty property = ngUser.PublicProperties.FirstOrDefault(p => p.Name == ksProperty.Name);
                        if (property != null)
                        {
                            property.Value = ksProperty.Value;
                        }
                        else
                        {
                            ngUser.PublicProperties.Add(ksProperty.Name, ksProperty.Value, false);
                        }
                        count++;
                        OnNotifyEntryExecuted(typeof(IDataProperty), ngUser.Name + "->" + ksProperty.Name, count);
                    }
                }

                OnNotifyEntityExecuted(typeof(IDataProperties), ngUser.Name, count);
                return count;
            }
            catch (Exception ex)
            {
                _logger.Error(ex);
                throw new ExporterException(ex);
            }
        }

        /// <summary>
        /// Async property copy used for each exported user. ngUser must be a SecurityData.User,
        /// otherwise Guard rejects it. Each collection is processed only when the source has
        /// entries, and each is saved through SecurityDataFacade before the next one starts.
        /// </summary>
        public async Task<int> ExportUserPropertiesAsync(DbServer.User ksUser, IUser ngUser)
        {
            OnNotifyEntityExecuting(typeof(IDataProperties), ksUser.Name, ksUser.PrivateProperties.Count + ksUser.PublicProperties.Count);
            _logger.Debug("Importing properties");
            try
            {
                int count = 0;
                SecurityData.User realUser = Guard.ArgumentIsOfType<SecurityData.User>(ngUser);

                if (ksUser.PrivateProperties.Count > 0)
                {
                    // The user needs a non-empty private properties id before its properties are
                    // saved, so one is created when it is null or Guid.Empty.
                    if (!realUser.PrivatePropertiesId.HasValue || realUser.PrivatePropertiesId == Guid.Empty)
                    {
                        realUser.PrivatePropertiesId = Guid.NewGuid();
                    }

                    foreach (DbServer.Property ksProperty in ksUser.PrivateProperties.OfType<DbServer.Property>())
                    {
                        // Unnamed properties are reported and skipped, and same-named ones get the
                        // source value in place. Any exception while reading a property logs a
                        // warning and skips just that property, so one bad COM property does not
                        // stop the rest.
                        try
                        {
                            if (ksProperty.Name == null)
                            {
                                OnUserMessage(Resources.Text_PropertyNoName, UserMessageSeverity.Information);
                                continue;
                            }
                            DataProperty existing = realUser.PrivatePropertiesInstances.FirstOrDefault(p => p.Name == ksProperty.Name);
                            if (existing != null)
                            {
                                existing.Value = ksProperty.Value;
                                continue;
                            }
                        }
                        catch
                        {
                            _logger.Warn("Private property not exported");
                            continue;
                        }

                        // Only properties that are new to the target reach this point; they are
                        // converted with the exporter's Scope and added, then the COM wrapper is
                        // handed to ReleaseIfComObject.
                        DataProperty property = (DataProperty)PropertyExtensions.AsDataProperty(ksProperty, Scope);
                        realUser.AddPrivateProperty(property);
                        if (IsVerbose)
                        {
                            OnNotifyEntryExecuted(typeof(IDataProperty), ngUser.Name + "->" + ksProperty.Name, count);
                        }
                        braraVio.Common.Interop.Extensions.ReleaseIfComObject(ksProperty, false);
                    }

                    await SecurityInstance.SecurityDataFacade.SaveUserPropertiesAsync(realUser, true);
                    // Counts all private properties the user holds after the save, not just those
                    // copied; for example, 2 already present and 3 added give 5.
                    count += realUser.PrivatePropertiesInstances.Count;
                }

                if (ksUser.PublicProperties.Count > 0)
                {
                    if (!realUser.PublicPropertiesId.HasValue || realUser.PublicPropertiesId == Guid.Empty)
                    {
                        realUser.PublicPropertiesId = Guid.NewGuid();
                    }

                    foreach (DbServer.Property ksProperty in ksUser.PublicProperties.OfType<DbServer.Property>())
                    {
                        try
                        {
                            if (ksProperty.Name == null)
                            {
                                OnUserMessage(Resources.Text_PropertyNoName, UserMessageSeverity.Information);
                                continue;
                            }
                            DataProperty existing = realUser.PublicPropertiesInstances.FirstOrDefault(p => p.Name == ksProperty.Name);
                            if (existing != null)
                            {
                                existing.Value = ksProperty.Value;
                                continue;
                            }
                        }
                        catch
                        {
                            _logger.Warn("Public property not exported");
                            continue;
                        }

                        DataProperty property = (DataProperty)PropertyExtensions.AsDataProperty(ksProperty, Scope);
                        realUser.AddPublicProperty(property);
                        if (IsVerbose)
                        {
                            OnNotifyEntryExecuted(typeof(IDataProperty), ngUser.Name + "->" + ksProperty.Name, count);
                        }
                        braraVio.Common.Interop.Extensions.ReleaseIfComObject(ksProperty, false);
                    }

                    // Same save as for private properties, with false instead of true as the
                    // second argument.
                    await SecurityInstance.SecurityDataFacade.SaveUserPropertiesAsync(realUser, false);
                    count += realUser.PublicPropertiesInstances.Count;
                }

                OnNotifyEntityExecuted(typeof(IDataProperties), ngUser.Name, count);
                return count;
            }
            catch (Exception ex)
            {
                _logger.Error(ex);
                throw new ExporterException(ex);
            }
        }

        /// <summary>
        /// Requires an ADMIN user in the source database. Its Oid becomes AdminUserObjectId, and
        /// its properties are written through one SecurityDataContext that is disposed once both
        /// preparation steps finish.
        /// </summary>
        public override void Initialize()
        {
            _logger.Debug("Initializing the admin user");
            OnNotifyInitializing(new ExportEventArgs(typeof(IUsers)));

            DbServer.User ksAdminUser = OrgDatabase.Users["ADMIN"];
            if (ksAdminUser == null)
            {
                throw new InvalidOperationException("ADMIN user not found in source DB!");
            }

            AdminUserObjectId = Guid.Parse(ksAdminUser.Oid);
            using (SecurityDataContext context = new SecurityDataContext(ConnectionString))
            {
                PrepareAdminUser(context, ksAdminUser);
                PrepareTenants(context, ksAdminUser);
            }

            OnNotifyInitialized(new ExportEventArgs(typeof(IUsers)));
        }

        /// <summary>
        /// Exports users in source order and returns how many were processed. The ACL license
        /// feature is read once and passed down, so a Windows identity is only copied when the
        /// source database licenses ACL. DEVELOPMENT is skipped unless IncludeDeveloper is set, and
        /// an exception from any user ends the loop.
        /// </summary>
        private async Task<int> ExportUsersAsync()
        {
            int total = OrgDatabase.Users.Count;
            OnNotifyProgress(0, total);
            OnNotifyEntityExecuting(typeof(IUsers), null, total);

            int count = 0;
            bool hasAcl = OrgDatabase.get_LicenseHasFeature("ACL");

            foreach (DbServer.User ksUser in OrgDatabase.Users.Cast<DbServer.User>())
            {
                if (ksUser.Name.Equals("DEVELOPMENT", StringComparison.OrdinalIgnoreCase) && !IncludeDeveloper)
                {
                    continue;
                }

                await ExportUserAsync(ksUser, hasAcl);
                count++;
                OnNotifyProgress(count, total);
            }

            OnNotifyEntityExecuted(typeof(IUsers), null, count);
            return count;
        }

        /// <summary>
        /// Creates or updates one target user with the same object id as the source user. The
        /// security context's current user must already exist and is not given the source password
        /// flags, display name or admin mode. Every other user is built from the source when
        /// missing and then takes those values from the source.
        /// </summary>
        private async Task ExportUserAsync(DbServer.User ksUser, bool hasAcl)
        {
            Guid userObjectId = Guid.Parse(ksUser.Oid);
            string userName = ksUser.Name;
            OnNotifyEntryExecuting(typeof(IUser), userName, 0);

            IUser ngUser = await SecurityInstance.SecurityDataFacade.GetUserAsync(userObjectId, true);

            // A different target user holding the same name is retired first, so the name is free
            // for this object id.
            IUser namedUser = await SecurityInstance.SecurityDataFacade.GetUserByNameAsync(userName);
            if (namedUser != null && namedUser.ObjectId != userObjectId)
            {
                await SecurityInstance.RetireUserAsync(namedUser.ObjectId);
            }

            if (userObjectId == SecurityInstance.CurrentUser.ObjectId)
            {
                if (ngUser == null)
                {
                    throw new EntryNotFoundException();
                }
            }
            else
            {
                if (ngUser == null)
                {
                    ngUser = SecurityExtensions.FromKeyStorage(ksUser, Scope, false, hasAcl);
                }
                ngUser.CanChangePassword = true;
                ngUser.MustChangePassword = true;
                ngUser.DisplayName = ksUser.FullName;
                // The admin mode is AdminRights divided by 65536 with integer division; for
                // example, 131072 / 65536 gives mode 2, and any bits below 65536 are dropped.
                ngUser.AdminMode = (AdministrationMode)((int)ksUser.AdminRights / 65536);
            }

            // Property container ids are assigned before the save, so they are part of the record
            // saved below; the cast requires a SecurityData.User.
            if (ksUser.PrivateProperties.Count > 0 && (!ngUser.PrivatePropertiesId.HasValue || ngUser.PrivatePropertiesId == Guid.Empty))
            {
                ((SecurityData.User)ngUser).PrivatePropertiesId = Guid.NewGuid();
            }

            if (ksUser.PublicProperties.Count > 0 && (!ngUser.PublicPropertiesId.HasValue || ngUser.PublicPropertiesId == Guid.Empty))
            {
                ((SecurityData.User)ngUser).PublicPropertiesId = Guid.NewGuid();
            }

            // Windows name and SID are copied only when the ACL feature is licensed and the source
            // value is non-empty. One specific COM error code is logged as a missing Windows name
            // association and ignored; any other COM error is rethrown.
            if (hasAcl)
            {
                try
                {
                    if (!string.IsNullOrEmpty(ksUser.WindowsName))
                    {
                        ngUser.WindowsName = ksUser.WindowsName;
                    }
                    if (!string.IsNullOrEmpty(ksUser.WindowsSID))
                    {
                        ngUser.WindowsSid = ksUser.WindowsSID;
                    }
                }
                catch (COMException ex)
                {
                    if (ex.HResult == -2147023564)
                    {
                        _logger.Warn(string.Concat("Missing WindowsName association in ", ngUser.Name));
                    }
                    else
                    {
                        throw;
                    }
                }
            }

            // Taken before SaveAsync so the check reflects the state before this export. A zero
            // UniqueId marks the user as new here, which decides below whether the default
            // password is set.
            bool isNew = ngUser.UniqueId == 0;
            await SecurityInstance.SecurityDataFacade.SaveAsync<IUser>(ngUser);

            // A source user with the database admin right gets a UserPermission record linking it
            // to the Administratoren permission.
            if ((ksUser.AdminRights & DbServer.OrgDbAdminRightsEnum.ORGDB_ADMINRIGHTS_DATABASE) == DbServer.OrgDbAdminRightsEnum.ORGDB_ADMINRIGHTS_DATABASE
                || (ngUser.PermissionsEffective.Any(p => p.Name == "Administratoren")
                    && ngUser.PermissionsEffective.All(p => p.Name != "Administratoren")))
            {
                IPermission adminPermission = await SecurityInstance.SecurityDataFacade.GetPermissionByNameAsync("Administratoren");
                await SecurityInstance.SecurityDataFacade.SaveAsync<SecurityData.UserPermission>(new SecurityData.UserPermission(userObjectId, adminPermission.ObjectId));
            }

            // The user-administration right grants full access on the five listed types. Without
            // it, those access entries are cleared, so a user who lost the right in the source
            // also loses it in the target on a rerun.
            if ((ksUser.AdminRights & DbServer.OrgDbAdminRightsEnum.ORGDB_ADMINRIGHTS_USERS) == DbServer.OrgDbAdminRightsEnum.ORGDB_ADMINRIGHTS_USERS)
            {
                MetadataInstance.ChangeAccess(typeof(SecurityData.AuthenticationInfo).GUID, ngUser.ObjectId, AccessMode.Full, true);
                MetadataInstance.ChangeAccess(typeof(DbServer.Permission).GUID, ngUser.ObjectId, AccessMode.Full, true);
                MetadataInstance.ChangeAccess(typeof(DbServer.Permissions).GUID, ngUser.ObjectId, AccessMode.Full, true);
                MetadataInstance.ChangeAccess(typeof(DbServer.User).GUID, ngUser.ObjectId, AccessMode.Full, true);
                MetadataInstance.ChangeAccess(typeof(DbServer.Users).GUID, ngUser.ObjectId, AccessMode.Full, true);
            }
            else
            {
                MetadataInstance.ClearAccess(ngUser.ObjectId, typeof(SecurityData.AuthenticationInfo).GUID, false);
                MetadataInstance.ClearAccess(ngUser.ObjectId, typeof(DbServer.Permission).GUID, false);
                MetadataInstance.ClearAccess(ngUser.ObjectId, typeof(DbServer.Permissions).GUID, false);
                MetadataInstance.ClearAccess(ngUser.ObjectId, typeof(DbServer.User).GUID, false);
                MetadataInstance.ClearAccess(ngUser.ObjectId, typeof(DbServer.Users).GUID, false);
            }

            // Only new users other than the security context's current user get
            // DefaultUserPassword; existing users keep their password. The old password is passed
            // as an empty SecureString.
            if (userObjectId != SecurityInstance.CurrentUser.ObjectId && isNew)
            {
                SecureString password = new SecureString();
                foreach (char c in DefaultUserPassword)
                {
                    password.AppendChar(c);
                }
                await SecurityInstance.ChangePasswordAsync(ngUser, new SecureString(), password, true);
            }

            // Runs after the user is saved above; license assignment wraps its own failures in
            // ExporterException.
            await AssignLicensesAsync(ksUser, ngUser);

            if (ksUser.PrivateProperties.Count > 0 || ksUser.PublicProperties.Count > 0)
            {
                await ExportUserPropertiesAsync(ksUser, ngUser);
            }

            OnNotifyEntryExecuted(typeof(IUser), ngUser.Name, 0);
        }

        /// <summary>
        /// Loads the target ADMIN user from the context by the source Oid and copies its properties
        /// with the synchronous method; a missing target ADMIN stops initialization with
        /// InvalidOperationException.
        /// </summary>
        private void PrepareAdminUser(SecurityDataContext context, DbServer.User ksAdminUser)
        {
            OnNotifyInitializing(new ExportEventArgs(typeof(IUser), "ADMIN"));

            Guid adminObjectId = Guid.Parse(ksAdminUser.Oid);
            SecurityData.User ngAdminUser = context.Users.Find(adminObjectId);
            if (ngAdminUser == null)
            {
                throw new InvalidOperationException("ADMIN user not found");
            }

            ExportUserProperties(ksAdminUser, ngAdminUser, context, false);

            OnNotifyInitialized(new ExportEventArgs(typeof(IUser), "ADMIN"));
        }

        private void PrepareTenants(SecurityDataContext context, DbServer.User ksAdminUser)
        {
        }
    }
}
