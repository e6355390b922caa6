/*
 * Loads the index descriptors of one table as untracked entities, with their title translations
 * and, on request, their property group and its property instances.
 */
using braraVio.Data.SqlProvider;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Microsoft.EntityFrameworkCore;
using braraVio.Metadata.Shared;
using braraVio.Metadata.Contracts;

namespace braraVio.Metadata.SqlProvider
{
    public partial class MetadataDataContext : SharedDataContext
    {
        public async Task<IEnumerable<IIndexDescriptor>> GetIndexesAsync(Guid tableObjectId, bool fullGraph = false)
        { 
            if (fullGraph)
            {
                // AsNoTracking means the context does not track the returned entities, so changes
                // made to them are not saved unless they are attached first.
                return await IndexDescriptors.AsNoTracking()
                    .Include(i => i.PropertyGroupInstance)
                        .ThenInclude(ti => ti.PropertyInstances)
                    .Include(i => i.TitleTranslationInstances)
                .Where(s => s.TableObjectId == tableObjectId).ToListAsync();
            }
            else
            {
                // Same filter, but only title translations are included, so this query does not
                // load PropertyGroupInstance; a table with no indexes yields an empty list.
                return await IndexDescriptors.AsNoTracking()
                    .Include(i => i.TitleTranslationInstances)
                .Where(s => s.TableObjectId == tableObjectId).ToListAsync();
            }
        }
    }
}
