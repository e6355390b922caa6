/*
 * An authentication record with a settable hash, a Guid and an integer identifier, plus creation
 * and modification info.
 */
using braraVio.Data.Contracts.Entity;
using System;

namespace braraVio.Security.Contracts
{
    public interface IAuthenticationInfo : IDataModificationInfo, IDataCreationInfo
    {
        string HashValue { get; set; }
        Guid ObjectId { get; }
        int UniqueId { get; }
    }
}
