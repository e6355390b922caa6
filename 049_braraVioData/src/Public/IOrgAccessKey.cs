/*
 * Describes an access key: nullable create, delete, execute, read and update flags plus names,
 * owner id and trustee type.
 */
using System;

namespace braraVio.Data.Public
{
    public interface IOrgAccessKey
    {
        bool? CanCreate { get; set; }

        bool? CanDelete { get; set; }

        bool? CanExecute { get; set; }

        bool? CanRead { get; set; }

        bool? CanUpdate { get; set; }

        string DisplayName { get; set; }

        string Name { get; set; }

        Guid OwnerObjectId { get; set; }

        int TrusteeType { get; set; }
    }
}
