/*
 * The main part of the security data facade, which the shared security context exposes, covering
 * users, permissions, languages and data properties. It offers read-only collections and lookups
 * by Guid or by name. It also assigns and removes user permissions, creates permissions with a
 * translated name, changes passwords and saves user properties. Nearly every operation comes as a
 * synchronous and asynchronous pair, with the same parameters and defaults on both sides.
 */
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using System;
using System.Collections.Generic;
using System.Security;
using System.Threading.Tasks;

namespace braraVio.Security.Contracts
{
    public partial interface ISecurityDataFacade : IDataFacadeBase
    {
        Guid InstanceId { get; }
        IEnumerable<ILanguage> LanguagesReadonly { get; }
        IEnumerable<IPermission> PermissionsReadonly { get; }
        IEnumerable<IUser> UsersReadonly { get; }

        void AssignUserPermission(Guid userObjectId, Guid permissionObjectId);
        Task AssignUserPermissionAsync(Guid userObjectId, Guid permissionObjectId);
        Task ChangePasswordAsync(IUser user, SecureString oldPassword, SecureString newPassword, bool suspendValidation);
        /// <summary>
        /// A new permission takes its name, a translated name and the culture of that translation.
        /// </summary>
        Task<IPermission> CreatePermissionAsync(string permissionName, string translatedName, string translationCulture);
        Task DropUserPermissionAsync(Guid userObjectId, Guid permissionObjectId);
        
        /// <summary>
        /// This method takes an effective flag that defaults to false, while the Effective and
        /// Explicit methods below put that choice in the method name instead.
        /// </summary>
        IEnumerable<IPermission> GetPermissionsForUser(Guid userObjectId, bool effective = false);
        Task<IEnumerable<IPermission>> GetPermissionsForUserAsync(Guid userObjectId, bool effective = false);
        IEnumerable<IPermission> GetEffectivePermissionsForUser(Guid userObjectId);
        Task<IEnumerable<IPermission>> GetEffectivePermissionsForUserAsync(Guid userObjectId);
        IEnumerable<IPermission> GetExplicitPermissionsForUser(Guid userObjectId);
        Task<IEnumerable<IPermission>> GetExpicitPermissionsForUserAsync(Guid userObjectId);

        /// <summary>
        /// fullGraph defaults to true for lookups of a single permission, property group or user,
        /// but to false in GetPermissions, which also takes a refreshCache flag.
        /// </summary>
        IPermission GetPermission(Guid objectId, bool fullGraph = true);
        Task<IPermission> GetPermissionAsync(Guid objectId, bool fullGraph = true);
        IPermission GetPermissionByName(string name);
        Task<IPermission> GetPermissionByNameAsync(string name);
        IEnumerable<IPermission> GetPermissions(bool fullGraph = false, bool refreshCache = false);
        Task<IEnumerable<IPermission>> GetPermissionsAsync(bool fullGraph = false, bool refreshCache = false);
        IDataProperty GetProperty(Guid propertyId);
        Task<IDataProperty> GetPropertyAsync(Guid propertyId);
        IDataProperty GetPropertyByName(string propertyName);
        Task<IDataProperty> GetPropertyByNameAsync(string propertyName);
        IPropertyGroup GetPropertyGroup(Guid groupObjectId, bool fullGraph = true);
        Task<IPropertyGroup> GetPropertyGroupAsync(Guid groupObjectId, bool fullGraph = true);
        IUser GetUser(Guid userObjectId, bool fullGraph = true);
        Task<IUser> GetUserAsync(Guid userObjectId, bool fullGraph = true);
        IUser GetUserByName(string name);
        Task<IUser> GetUserByNameAsync(string name);
        IEnumerable<IUser> GetUsersById(IEnumerable<Guid> userIds);
        Task<IEnumerable<IUser>> GetUsersByIdAsync(IEnumerable<Guid> userIds);
        /// <summary>
        /// This method picks private or non-private properties with a flag, while
        /// SavePrivateUserPropertiesAsync covers only the private case.
        /// </summary>
        Task SaveUserPropertiesAsync(IUser user, bool isPrivateProperties);
        Task SavePrivateUserPropertiesAsync(IUser user);
        Task<bool> ValidatePermissionForUserAsync(Guid userObjectId, string name);
        Task<bool> ValidatePermissionForUserAsync(Guid userObjectId, Guid permissionObjectId);
    }
}
