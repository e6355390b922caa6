using braraVio.Data.Contracts;

namespace braraVio.Licensing.Contracts
{
    /// <summary>
    /// The licensing context that a metadata facade creates for a connection string.
    /// </summary>
    public interface ILicensingContext : IContextBase
    {
    }
}
