/*
 * Finds a table descriptor by ObjectId, returning the first in sequence order when several share
 * the id and null when none does.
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
    public static class TableDescriptorBehaviors
    {
        public static ITableDescriptor Find(this IEnumerable<ITableDescriptor> tableDescriptors, Guid objectId)
        {
            return tableDescriptors.FirstOrDefault(p => p.ObjectId == objectId);
        }

        /// <summary>
        /// Same scan run through Task.Run, so the sequence is enumerated on another thread after
        /// this method returns.
        /// </summary>
        public static Task<ITableDescriptor> FindAsync(this IEnumerable<ITableDescriptor> tableDescriptors, Guid objectId)
        {
            return Task.Run(() => tableDescriptors.FirstOrDefault(p => p.ObjectId == objectId));
        }
    }
}
