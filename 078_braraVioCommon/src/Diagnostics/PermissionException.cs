/*
 * A BraraVioException for a missing permission that can record the object id. The Guid-only
 * constructor formats a resource message with that id and chains to the Guid-and-message
 * constructor, which sets MissingPermissionObjectId. The other constructors leave it at its
 * default.
 */
using System;

using braraVio.Common.Properties;

namespace braraVio.Common.Diagnostics
{
    public class PermissionException : BraraVioException
    {
        public Guid MissingPermissionObjectId { get; set; }

        public PermissionException() : base(Resources.Exception_MissingPermission)
        {
        }

        public PermissionException(Guid missingOid) : this(missingOid, String.Format(Resources.Exception_MissingPermissionOid, missingOid))
        {
        }

        public PermissionException(string message) : base(message)
        {
        }

        public PermissionException(Guid missingOid, string message) : base(message)
        {
            MissingPermissionObjectId = missingOid;
        }
    }
}
