using System;
using System.Collections.Generic;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// A named set of marked records of one table.
    /// </summary>
    public interface IUserMark : IDataEntityBase, ITitledEntity
    {
        ICollection<Guid> MarkedRecords { get; }

        ITableDescriptor Table { get; }

        Guid TableObjectId { get; set; }

        int AddEntry(Guid objectId);

        void Clear();

        int RemoveEntry(Guid objectId);
    }
}
