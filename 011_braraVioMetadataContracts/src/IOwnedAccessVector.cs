using braraVio.Data.Contracts;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// An access vector read for its owner (the trustee), as the metadata context returns them per user.
    /// </summary>
    public interface IOwnedAccessVector : IAccessVector
    {
    }
}
