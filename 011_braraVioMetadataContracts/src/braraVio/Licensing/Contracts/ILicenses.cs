using braraVio.Data.Contracts.Collections;

namespace braraVio.Licensing.Contracts
{
    /// <summary>
    /// The collection of <see cref="ILicense"/> elements (the entity that 065's licence export reports).
    /// </summary>
    public interface ILicenses : IDataCollection<ILicense>
    {
    }
}
