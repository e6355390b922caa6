/*
 * This part of the security data facade keeps a permission's sub-permissions up to date and checks
 * a user's access. An access check targets either a field or a reference object Guid with an
 * AccessMode, and it merges with the main declaration into one contract.
 */
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using System;
using System.Security;
using System.Threading.Tasks;

namespace braraVio.Security.Contracts
{
    public partial interface ISecurityDataFacade : IDataFacadeBase
    {
        Task DropSubPermissionsAsync(IPermission permission);
        Task UpdateSubPermissionsAsync(IPermission permission);

        bool UserCanReadField(Guid userObjectId, Guid fieldObjectId);
        bool ValidateAccessForUser(Guid userObjectId, Guid referenceObjectId, AccessMode accessMode);
        Task<bool> ValidateAccessForUserAsync(Guid userObjectId, Guid referenceObjectId, AccessMode accessMode);
    }
}
