/*
 * Links one user to one permission by their ObjectIds, with optional references to the user and
 * permission objects; User creates these links with only the two ids filled in.
 */
using braraVio.Data.Contracts;
using braraVio.Data.Shared;
using System;

namespace braraVio.Security.Data
{
    public class UserPermission : BaseWithCreationInfo
    {
        private Guid _permissionObjectId;
        private Guid _userObjectId;

        public override string Name
        {
            get => throw new NotImplementedException();
            set => throw new NotImplementedException();
        }

        /// <summary>
        /// Gibt die ObjectId des Benutzers zurück oder legt diese fest.
        /// </summary>
        public Guid UserObjectId
        {
            get => _userObjectId;
            set => SetPropertyValue(ref _userObjectId, value);
        }

        /// <summary>
        /// Plain reference kept apart from UserObjectId; setting one does not update the other.
        /// </summary>
        public User UserInstance { get; set; }


        /// <summary>
        /// Gibt die ObjectId der Berechtigung zurück oder legt diese fest.
        /// </summary>
        public Guid PermissionObjectId
        {
            get => _permissionObjectId;
            set => SetPropertyValue(ref _permissionObjectId, value);
        }

        public Permission PermissionInstance { get; set; }

        public UserPermission()
            : base()
        {
        }

        /// <summary>
        /// Assigns both ids through their setters; UserInstance and PermissionInstance stay unset
        /// and are not derived from these ids.
        /// </summary>
        public UserPermission(Guid userObjectId, Guid permissionObjectId)
            : this()
        {
            UserObjectId = userObjectId;
            PermissionObjectId = permissionObjectId;
        }
    }
}
