/*
 * Models one access entry: five nullable permission flags plus the ids of the referenced object
 * and of its owner.
 */
using System;

namespace braraVio.Data.Entity.Contracts
{
    public interface IAccessVector : IOrgDataEntity
    {
        bool? IsCanCreate { get; set; }

        bool? IsCanDelete { get; set; }

        bool? IsCanExecute { get; set; }

        bool? IsCanRead { get; set; }

        bool? IsCanUpdate { get; set; }

        Guid ReferenceObjectId { get; }

        Guid OwnerObjectId { get; }
    }
}
