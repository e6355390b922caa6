/*
 * Extends the shared security context with login and logoff events, collections of permissions and
 * users, and operations for passwords, permission lookup, access checks and saving entities. Most
 * operations come as a synchronous and asynchronous pair with matching parameters. An access check
 * names a reference object by Guid plus an AccessMode, and can be made with or without an explicit
 * user id. The user-specific checks and ValidatePermissionForUserAsync have the same signatures as
 * ISecurityDataFacade methods.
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
    public interface ISecurityContext: ISharedSecurityContext
    {
        event EventHandler<SessionInfoEventArgs> UserLoggedIn;
        event EventHandler<SessionInfoEventArgs> UserLoggedOff;

        IEnumerable<IPermission> AllPermissions { get; }
        IEnumerable<IUser> AllUsers { get; }
        IEnumerable<IUser> AllActiveUsers { get; }
        IPermissions Permissions { get; }
        IDataProperties Properties { get; }
        IUsers Users { get; }

        /// <summary>
        /// suspendValidation defaults to false here, but the facade's ChangePasswordAsync requires
        /// the caller to pass it.
        /// </summary>
        void ChangePassword(IUser user, SecureString oldPassword, SecureString newPassword, bool suspendValidation = false);
        Task ChangePasswordAsync(IUser user, SecureString oldPassword, SecureString newPassword, bool suspendValidation = false);
        IEnumerable<IPermission> GetSubPermissionsFor(Guid objectId);
        IEnumerable<IUser> GetUsersForPermission(Guid permissionObjectId, bool recursive = false);
        IEnumerable<IPermission> GetUserPermissions(Guid userObjectId);
        Task<IEnumerable<IPermission>> GetUserPermissionsAsync(Guid userObjectId);
        Task<IEnumerable<IUser>> GetUsersForPermissionAsync(Guid permissionObjectId, bool recursive = false);
        Task<bool> RetireUserAsync(Guid userObjectId);
        void SaveEntity(IDataEntityBase entity);
        Task<int> SaveEntityAsync(IDataEntityBase entity);
        bool ValidateAccess(Guid referenceObjectId, AccessMode accessMode);
        Task<bool> ValidateAccessAsync(Guid referenceObjectId, AccessMode accessMode);
        bool ValidateAccessForUser(Guid userObjectId, Guid referenceObjectId, AccessMode accessMode);
        Task<bool> ValidateAccessForUserAsync(Guid userObjectId, Guid referenceObjectId, AccessMode accessMode);
        /// <summary>
        /// A permission can be checked by name or by object id, and the two overloads differ only
        /// in the type of the second parameter.
        /// </summary>
        Task<bool> ValidatePermissionForUserAsync(Guid userObjectId, string name);
        Task<bool> ValidatePermissionForUserAsync(Guid userObjectId, Guid permissionObjectId);
    }
}
