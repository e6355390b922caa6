using braraVio.Data.Contracts.Collections;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// The collection of <see cref="IPersistedVariable"/> elements.
    /// </summary>
    public interface IPersistedVariables : IDataCollection<IPersistedVariable>
    {
    }
}
