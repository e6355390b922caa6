using braraVio.Data.Contracts.Entity;
using braraVio.Metadata.Contracts;

namespace braraVio.Metadata.LegacyContracts
{
    /// <summary>
    /// A table descriptor of the EF metadata model: a table descriptor whose access is granted and denied on itself.
    /// </summary>
    public interface ILegacyTableDescriptor : ITableDescriptor, IPermissionAccess
    {
    }
}
