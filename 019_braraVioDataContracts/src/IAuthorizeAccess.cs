/*
 * Exposes read-only create, delete, read and update permission flags.
 */
namespace braraVio.Data.Contracts
{
    public interface IAuthorizeAccess
    {
        bool CanCreate { get; }
        bool CanDelete { get; }
        bool CanRead { get; }
        bool CanUpdate { get; }
    }
}
