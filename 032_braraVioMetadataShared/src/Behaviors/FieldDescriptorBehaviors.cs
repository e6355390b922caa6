/*
 * Finds field descriptors by ObjectId through extension methods. Each method returns the first
 * match in sequence order, or null when nothing matches.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using braraVio.Common.ComponentModel;
using braraVio.Data.Contracts;
using braraVio.Metadata.Contracts;

namespace braraVio.Metadata.Shared.Behaviors
{
    public static class FieldDescriptorBehaviors
    {
        public static IFieldDescriptor Find(this IEnumerable<IFieldDescriptor> fields, Guid objectId)
        {
            return fields.FirstOrDefault(p => p.ObjectId == objectId);
        }

        /// <summary>
        /// Scans on a thread-pool thread, so a null sequence faults the returned task instead of
        /// throwing here.
        /// </summary>
        public static Task<IFieldDescriptor> FindAsync(this IEnumerable<IFieldDescriptor> fields, Guid objectId)
        {
            return Task.Run(() => fields.FirstOrDefault(p => p.ObjectId == objectId));
        }
    }
}
