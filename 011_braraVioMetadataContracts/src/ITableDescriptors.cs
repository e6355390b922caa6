using braraVio.Data.Contracts.Collections;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// The collection of <see cref="ITableDescriptor"/> elements.
    /// </summary>
    public interface ITableDescriptors : IDataCollection<ITableDescriptor>
    {
        ITableDescriptor this[string name] { get; }
    }
}
