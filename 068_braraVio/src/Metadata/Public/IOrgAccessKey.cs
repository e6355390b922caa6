/*
 * Access entry with an owner object id and a trustee type; each Can flag is a nullable bool, so it
 * can be true, false or unset.
 */
using System;

namespace braraVio.Metadata.Public
{
    public interface IOrgAccessKey
    {
        Nullable<bool> CanCreate { get; set; }
        Nullable<bool> CanDelete { get; set; }
        Nullable<bool> CanExecute { get; set; }
        Nullable<bool> CanRead { get; set; }
        Nullable<bool> CanUpdate { get; set; }
        string DisplayName { get; set; }
        string Name { get; set; }
        Guid OwnerObjectId { get; set; }
        int TrusteeType { get; set; }
    }
}
