/*
 * Read-only queries load field descriptors and index descriptors from the metadata store, either
 * by their own object id or by the id of the table that owns them. A flag picks between a shallow
 * row and a full graph with eager-loaded related entities. Each query uses AsNoTracking, so
 * returned entities are detached from the change tracker and changes made to them are not saved
 * through this context. The synchronous and asynchronous variants run the same queries and return
 * the same shapes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using braraVio.Metadata.Contracts;
using System.Threading.Tasks;
using braraVio.Data.SqlProvider;
using braraVio.Metadata.Shared;
using Microsoft.EntityFrameworkCore;

namespace braraVio.Metadata.SqlProvider
{
    public partial class MetadataDataContext : SharedDataContext
    {
        #region FieldDescriptor

        /// <summary>
        /// A missing id yields null through FirstOrDefault. The shallow form returns only the
        /// descriptor's own columns and leaves its navigation properties unloaded.
        /// </summary>
        public IFieldDescriptor GetFieldDescriptor(Guid fieldObjectId, bool fullGraph)
        {

            if (!fullGraph)
            {
                // return the core element only
                return FieldDescriptors.AsNoTracking()
                    .FirstOrDefault(p => p.ObjectId == fieldObjectId);
            }
            

            // The full graph loads the property group together with its property instances, and
            // the lookup together with its value entries, in the same query.
            return FieldDescriptors.AsNoTracking()
                .Include(i => i.PropertyGroupInstance)
                                .ThenInclude(ti => ti.PropertyInstances)
                .Include(i => i.LookupInstance)
                    .ThenInclude( ti => ti.ValueEntries)
                .FirstOrDefault(p => p.ObjectId == fieldObjectId);
        }

        /// <summary>
        /// This is the awaitable twin of GetFieldDescriptor, with the same includes and the same
        /// null result when no row matches.
        /// </summary>
        public async Task<IFieldDescriptor> GetFieldDescriptorAsync(Guid fieldObjectId, bool fullGraph)
        {

            FieldDescriptor result;

            if (fullGraph)
            {
                result = await FieldDescriptors.AsNoTracking()
                    .Include(i => i.PropertyGroupInstance)
                    .ThenInclude(ti => ti.PropertyInstances)
                    .Include(i => i.LookupInstance)
                    .ThenInclude(ti => ti.ValueEntries)
                    .FirstOrDefaultAsync(p => p.ObjectId == fieldObjectId);
            }
            else // return the core element only
            {
                result = await FieldDescriptors.AsNoTracking()
                    .FirstOrDefaultAsync(p => p.ObjectId == fieldObjectId);
            }

            return result;
        }

        /// <summary>
        /// Guid.Empty means no table filter, so every field descriptor of every table is returned.
        /// In both list forms the property group is loaded without its property instances, unlike
        /// the single-field full graph.
        /// </summary>
        public IEnumerable<IFieldDescriptor> GetFieldDescriptors(Guid tableObjectId, bool fullGraph = false)
        {
            if (tableObjectId != Guid.Empty)
            {
                if (fullGraph)
                {
                    // AsNoTracking applies to the whole query even though it follows the Include
                    // calls.
                    return FieldDescriptors
                        .Include(i => i.LookupInstance)
                        .ThenInclude(ti => ti.ValueEntries)
                        .Include(i => i.PropertyGroupInstance)
                        .AsNoTracking()
                        .Where(p => p.TableObjectId == tableObjectId)
                        .ToList();
                }
                else
                {
                    return FieldDescriptors.AsNoTracking()
                        .Where(p => p.TableObjectId == tableObjectId)
                        .ToList();
                }
            }


            // An unfiltered full-graph read loads lookups and value entries for every field, so
            // its cost grows with the whole table.
            if (fullGraph)
            {
                return FieldDescriptors.AsNoTracking()
                    .Include(i => i.LookupInstance)
                    .ThenInclude(ti => ti.ValueEntries)
                    .Include(i => i.PropertyGroupInstance)
                    .ToList();
            }

            // ToList runs the query at once, so callers receive a materialised list rather than a
            // deferred query.
            return FieldDescriptors.AsNoTracking().ToList();
        }

        /// <summary>
        /// This mirrors GetFieldDescriptors branch for branch, including the Guid.Empty rule and
        /// the shallower property-group load.
        /// </summary>
        public async Task<IEnumerable<IFieldDescriptor>> GetFieldDescriptorsAsync(Guid tableObjectId, bool fullGraph = false)
        {
            List<FieldDescriptor> result;

            if (tableObjectId != Guid.Empty)
            {
                if (fullGraph)
                {
                    result = await FieldDescriptors
                        .Include(i => i.LookupInstance)
                          .ThenInclude(ti => ti.ValueEntries)
                        .Include(i => i.PropertyGroupInstance)
                        .AsNoTracking()
                        .Where(p => p.TableObjectId == tableObjectId)
                        .ToListAsync();
                }
                else
                {
                    result = await FieldDescriptors.AsNoTracking()
                        .Where(p => p.TableObjectId == tableObjectId)
                        .ToListAsync();
                }
            }
            else
            {
                if (fullGraph)
                {
                    result = await FieldDescriptors.AsNoTracking()
                        .Include(i => i.LookupInstance)
                          .ThenInclude(ti => ti.ValueEntries)
                        .Include(i => i.PropertyGroupInstance)
                        .ToListAsync();
                }
                else
                {
                    result = await FieldDescriptors.AsNoTracking()
                        .ToListAsync();
                }
            }

            return result;
        }
        #endregion

        #region IndexDescriptor

        /// <summary>
        /// Unlike the field methods, fullGraph defaults to true here. Title translations are loaded
        /// in both forms, so only the property group and its properties depend on the flag.
        /// </summary>
        public IIndexDescriptor GetIndex(Guid objectId, bool fullGraph = true)
        {
            if (!fullGraph)
            {
                return IndexDescriptors
                    .AsNoTracking()
                    .Include(i => i.TitleTranslationInstances)
                    .FirstOrDefault(p => p.ObjectId == objectId);
            }
            return IndexDescriptors
                .AsNoTracking()
                .Include(i => i.PropertyGroupInstance)
                    .ThenInclude(ti => ti.PropertyInstances)
                .Include(i => i.TitleTranslationInstances)
                .FirstOrDefault(p => p.ObjectId == objectId);
        }

        /// <summary>
        /// This is the awaitable twin of GetIndex, with the same default, the same includes and
        /// null when no row matches.
        /// </summary>
        public async Task<IIndexDescriptor> GetIndexAsync(Guid objectId, bool fullGraph = true)
        {
            IndexDescriptor result;

            if (fullGraph)
            {
                result = await IndexDescriptors.AsNoTracking()
                   .Include(i => i.PropertyGroupInstance)
                        .ThenInclude(ti => ti.PropertyInstances)
                    .Include(i => i.TitleTranslationInstances)
                    .FirstOrDefaultAsync(p => p.ObjectId == objectId);
            }
            else
            {
                result = await IndexDescriptors.AsNoTracking()
                    .Include(i => i.TitleTranslationInstances)
                    .FirstOrDefaultAsync(p => p.ObjectId == objectId);
            }
            return result;
        }

        /// <summary>
        /// There is no Guid.Empty shortcut here. An empty id only matches indexes whose
        /// TableObjectId is itself empty, so it never returns every index. The full graph adds
        /// property groups with their properties to the title translations.
        /// </summary>
        public IEnumerable<IIndexDescriptor> GetIndexes(Guid tableObjectId, bool fullGraph = false)
        {
            if (fullGraph)
            {
                return IndexDescriptors.AsNoTracking()
                    .Include(i => i.PropertyGroupInstance)
                        .ThenInclude(ti => ti.PropertyInstances)
                    .Include(i => i.TitleTranslationInstances)
                    .Where(s => s.TableObjectId == tableObjectId)
                    .ToList();
            }

            // The shallow list still includes title translations, matching the shallow
            // single-index lookup.
            return IndexDescriptors.AsNoTracking()
                .Include(i => i.TitleTranslationInstances)
                .Where(s => s.TableObjectId == tableObjectId)
                .ToList();
        }
        #endregion
    }
}
