/*
 * Read-only lookups for the metadata store: each method builds an Entity Framework Core query over
 * one of the context's sets and returns the first match or a list. Most lookups come in sync and
 * async pairs, and a fullGraph flag chooses how many related collections are eagerly loaded with
 * Include and ThenInclude. Single-item lookups return null when no row matches. The
 * supported-language list is cached in a field that both language methods share.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Microsoft.EntityFrameworkCore;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Data.SqlProvider;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Shared;

namespace braraVio.Metadata.SqlProvider
{
    public partial class MetadataDataContext : SharedDataContext
    {
		#region Public

        /// <summary>
        /// Selects relations whose detail side is the given table, so each result points at one of
        /// its master tables. With fullGraph, both table descriptors and both index descriptors are
        /// loaded; otherwise those navigation properties stay unloaded.
        /// </summary>
        public async Task<IEnumerable<IRelationDescriptor>> GetMasterRelationsAsync(Guid referenceObjectId, bool fullGraph = false)
        {
            var result = fullGraph
                ? await RelationDescriptors.AsNoTracking()
                    .Include(i => i.MasterTableInstance)
                    .Include(i => i.DetailTableInstance)
                    .Include(i => i.MasterIndexInstance)
                    .Include(i => i.DetailIndexInstance)
                    .Where(p => p.DetailTableObjectId == referenceObjectId)
                    .ToListAsync()
                : await RelationDescriptors.AsNoTracking()
                    .Where(p => p.DetailTableObjectId == referenceObjectId)
                    .ToListAsync();
            return result;
        }

        public int GetNextFreeTenantCookie()
        {
            // Max runs in SQL over all tenants, and with no tenant rows a non-nullable int Max
            // throws rather than returning zero.
            var result = Tenants.Max(p => p.SqlCookie);
            // The cookie is the tenant's bit number (its mask is 2 to that power), so the next free
            // one follows the highest: the sequence runs 2, 3, 4.
            return result + 1;
        }
        public IPersistedVariable GetPersistedVariable(Guid objectId, bool fullGraph)
        {
            // The condition is negated here, so the first branch is the small graph. ValueEntries
            // load either way, and fullGraph only adds the property group with its properties.
            var result = !fullGraph
                ? PersistedVariables
                    .AsNoTracking()
                    .Include(i => i.ValueEntries)
                    .FirstOrDefault(p => p.ObjectId == objectId)
                : PersistedVariables
                    .AsNoTracking()
                    .Include(i => i.ValueEntries)
                    .Include(i => i.PropertyGroupInstance)
                    .ThenInclude(ti => ti.PropertyInstances)
                    .FirstOrDefault(p => p.ObjectId == objectId);
            return result;
        }

        public async Task<IPersistedVariable> GetPersistedVariableAsync(Guid objectId, bool fullGraph)
        {
            var result = fullGraph
                ? await PersistedVariables
                    .AsNoTracking()
                    .Include(i => i.ValueEntries)
                    .Include(i => i.PropertyGroupInstance)
                    .ThenInclude(ti => ti.PropertyInstances)
                    .FirstOrDefaultAsync(p => p.ObjectId == objectId)
                : await PersistedVariables
                    .AsNoTracking()
                    .Include(i => i.ValueEntries)
                    .FirstOrDefaultAsync(p => p.ObjectId == objectId);
            return result;
        }

        public IRelationDescriptor GetRelation(Guid objectId)
        {
            // Only the relation row itself is read, without the tables or indexes that
            // GetMasterRelationsAsync can load.
            var result = RelationDescriptors
                .AsNoTracking()
                .FirstOrDefault(p => p.ObjectId == objectId);
            return result;
        }
        public async Task<IRelationDescriptor> GetRelationAsync(Guid objectId)
        {
            var result = await RelationDescriptors
                .AsNoTracking()
                .FirstOrDefaultAsync(p => p.ObjectId == objectId);
            return result;
        }

        public ITableDescriptor GetTableDescriptor(Guid tableObjectId, bool fullGraph)
        {
            // The property group, its properties and the title translations load in both branches,
            // and fullGraph adds the field and index descriptors.
            var result = !fullGraph
                ? TableDescriptors.AsNoTracking()
                    .Include(i => i.PropertyGroupInstance)
                        .ThenInclude(ti => ti.PropertyInstances)
                    .Include(i => i.TitleTranslationInstances)
                    .FirstOrDefault(p => p.ObjectId == tableObjectId)
                : TableDescriptors.AsNoTracking()
                    .Include(i => i.FieldDescriptorInstances)
                    .Include(i => i.IndexDescriptorInstances)
                    .Include(i => i.PropertyGroupInstance)
                        .ThenInclude(ti => ti.PropertyInstances)
                    .Include(i => i.TitleTranslationInstances)
                    .FirstOrDefault(p => p.ObjectId == tableObjectId);
            return result;
        }
        /// <summary>
        /// This overload defaults to the full graph, while the synchronous one needs the flag
        /// passed.
        /// </summary>
        public async Task<ITableDescriptor> GetTableDescriptorAsync(Guid tableObjectId, bool  fullGraph = true)
        {
            var result = fullGraph
                ? await TableDescriptors.AsNoTracking()
                    .Include(i => i.FieldDescriptorInstances)
                    .Include(i => i.IndexDescriptorInstances)
                    .Include(i => i.PropertyGroupInstance)
                        .ThenInclude(ti => ti.PropertyInstances)
                    .Include(i => i.TitleTranslationInstances)
                    .FirstOrDefaultAsync(p => p.ObjectId == tableObjectId)
                : await TableDescriptors.AsNoTracking()
                    .Include(i => i.PropertyGroupInstance)
                        .ThenInclude(ti => ti.PropertyInstances)
                    .Include(i => i.TitleTranslationInstances)
                    .FirstOrDefaultAsync(p => p.ObjectId == tableObjectId);
            return result;
        }

        public virtual ITenant GetTenant(Guid tenantObjectId)
        {
            // No translations are included here, unlike GetTenantAsync, which loads
            // TitleTranslationInstances.
            var result = Tenants.AsNoTracking()
                .FirstOrDefault(p => p.ObjectId == tenantObjectId);
            return result;
        }

        public virtual async Task<ITenant> GetTenantAsync(Guid tenantObjectId)
        {
            var result = await Tenants.AsNoTracking()
                .Include(i => i.TitleTranslationInstances)
                .FirstOrDefaultAsync(p => p.ObjectId == tenantObjectId);            
            return result;
        }

        public async Task<ITenant> GetTenantByNameAsync(string tenantName)
        {
            // The database compares the names, so case sensitivity follows its collation, and if
            // names repeat the first row returned wins.
            var result = await Tenants.AsNoTracking()
                .FirstOrDefaultAsync(p => p.Name == tenantName);
            return result;
        }

        public IEnumerable<ILanguage> GetSupportedLanguages(bool refresh = false)
        {
            // _supportedLanguages is filled on the first call and reused until refresh is true.
            // Unlike the other lookups this query is tracked, so the cached entities stay attached
            // to this context.
            if (refresh || _supportedLanguages == null)
            {
                using (new MetadataDataContext())
                {
                    _supportedLanguages = Languages.ToList();
                }
            }
            return _supportedLanguages;
        }

        public async Task<IEnumerable<ILanguage>> GetSupportedLanguagesAsync(bool refresh = false)
        {
            if (refresh || _supportedLanguages == null)
            {
	               // This follows the same cache rule as the synchronous method, so either one can
	               // fill the cache for the other.
	               _supportedLanguages = await Languages.ToListAsync();
            }
            return _supportedLanguages;
        }

        #endregion
    }
}
