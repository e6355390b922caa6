using System;
using braraVio.Data.Contracts.Collections;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// Extended data collection class for binary objects.
    /// </summary>
    public interface IBinaryObjects : IDataCollection<IBinaryObject>
    {

        /// <summary>
        /// Get the binary matching the specified name.
        /// </summary>
        /// <value>
        /// Returns the binary object.
        /// </value>
        IBinaryObject this[string name]
        {
            // Lookup by name; Find gives lookup by object ID.
            get;
        }

        /// <summary>
        /// Find the binary with the matching object ID if that object is in the collection; otherwise null.
        /// </summary>
        /// <param name="objectId">The object ID of the binary object.</param>
        IBinaryObject Find(Guid objectId);
    }
}
