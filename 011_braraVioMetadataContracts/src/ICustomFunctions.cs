using braraVio.Data.Contracts.Collections;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// The collection of <see cref="ICustomFunction"/> elements.
    /// </summary>
    public interface ICustomFunctions : IDataCollection<ICustomFunction>
    {
        ICustomFunction this[string name] { get; }
    }
}
