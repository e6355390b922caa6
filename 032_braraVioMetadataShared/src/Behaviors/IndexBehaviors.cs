/*
 * Looks up index descriptors by ObjectId, yielding the first match in enumeration order or null;
 * the async form only moves that same scan onto the thread pool.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using braraVio.Metadata.Contracts;

namespace braraVio.Metadata.Shared.Behaviors
{
    public static class IndexBehaviors
    {
        public static IIndexDescriptor Find(this IEnumerable<IIndexDescriptor> indexes, Guid objectId)
        {
            return indexes.FirstOrDefault(p => p.ObjectId == objectId);
        }

        public static async Task<IIndexDescriptor> FindAsync(this IEnumerable<IIndexDescriptor> indexes, Guid objectId)
        {
            return await Task.Run(() => indexes.FirstOrDefault(p => p.ObjectId == objectId));
        }
    }
}
