using braraVio.Data.Contracts.Collections;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// The collection of <see cref="IRelationDescriptor"/> elements.
    /// </summary>
    public interface IRelationDescriptors : IDataCollection<IRelationDescriptor>
    {
    }
}
