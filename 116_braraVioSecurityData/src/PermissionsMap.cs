/*
 * A link record joining an owner permission to a child permission, each stored as an instance and
 * an ObjectId. Setting an instance also rewrites its id, storing Guid.Empty for null, while
 * setting an id directly leaves the instance unchanged. The setters assign fields without
 * SetPropertyValue, and Name throws NotSupportedException both ways.
 */
using System;
using braraVio.Data.Shared;

namespace braraVio.Security.Data
{
    public class PermissionsMap : BaseWithCreationInfo
    {
        public new string Name { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }

        private Guid _ownerObjectId;

        public Guid OwnerObjectId
        {
            get => _ownerObjectId; set
            {
                this._ownerObjectId = value;
            }
        }

        private Permission _ownerInstance;

        public Permission OwnerInstance
        {
            get => _ownerInstance; set
            {
                _ownerInstance = value;
                // Keeps the id in step with the assigned instance.
                this._ownerObjectId = value == null ? Guid.Empty : value.ObjectId;
            }
        }

        private Guid _permissionObjectId;

        public Guid PermissionObjectId
        {
            get => _permissionObjectId; set
            {
                this._permissionObjectId = value;
            }
        }

        private Permission _permissionInstance;

        public Permission PermissionInstance
        {
            get => _permissionInstance; set
            {
                _permissionInstance = value;
                // Same id sync as OwnerInstance, for the child side.
                this._permissionObjectId = value == null ? Guid.Empty : value.ObjectId;
            }
        }
    }
}
