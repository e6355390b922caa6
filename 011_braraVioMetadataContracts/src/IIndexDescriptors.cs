/*
 * Collection of index descriptors that also exposes the table descriptor owning them.
 */
using braraVio.Data.Contracts.Collections;
using braraVio.Data.Contracts.ComponentModel;

namespace braraVio.Metadata.Contracts
{
    public interface IIndexDescriptors : IDataCollection<IIndexDescriptor>
    {       
        ITableDescriptor Owner
        {
            get;
        }
    }
}
