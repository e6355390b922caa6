/*
 * Loads metadata records for a requested contract type T from the context's entity sets. It picks
 * the set by testing T against a series of interfaces, and the first interface T is assignable to
 * decides the query. Without a reference object id it returns every row of that set, and fullGraph
 * adds eager loading of related navigation data. With an id it filters by TableObjectId, and only
 * field, index, user mark expression, user mark and sum expression lists support that. All queries
 * use AsNoTracking, so returned entities are not tracked by this context, and a T that matches no
 * branch yields an empty array rather than an error.
 */
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Autofac;

using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.ChangeTracking;
using System;
using Microsoft.Data.SqlClient;
using System.Data;
using System.Collections.Concurrent;
using Microsoft.Extensions.Options;

using braraVio.Common.Contracts;

using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Data.SqlProvider;

using braraVio.Metadata.Contracts;
using braraVio.Metadata.Shared;
using braraVio.Security.Contracts;

namespace braraVio.Metadata.SqlProvider
{
    public partial class MetadataDataContext : SharedDataContext
    {
        /// <summary>
        /// Each matched entity set is cast to T and materialized with ToListAsync, so the stored
        /// entities must be convertible to T. Master and detail relation types raise
        /// NotSupportedException that directs callers to the dedicated relation methods, unless an
        /// earlier branch has already matched T.
        /// </summary>
        public async Task<IEnumerable<T>> GetListAsync<T>(Guid? referenceObjectId = null, bool fullGraph = false)
        {
            // Assigned by whichever fullGraph branch runs, just before its return; branches that
            // return a query directly do not use it.
            List<T> result;

            // Unfiltered path: each matched set is read in full. Tenants here always include their
            // title translations, whether or not fullGraph is set.
            if (!referenceObjectId.HasValue)
            {
                // Order matters: a type assignable to several of these interfaces is served by the
                // first one checked.
                if (typeof(ITableDescriptor).IsAssignableFrom(typeof(T)))
                {
                    // Only the fullGraph query sorts by Name and loads fields, indexes, the
                    // property group with its properties, and title translations. The plain query
                    // loads titles only and sets no ordering, so its row order is whatever the
                    // database returns.
                    if (fullGraph)
                        result = await TableDescriptors
                            .AsNoTracking()
                            .Include(i => i.FieldDescriptorInstances)
                            .Include(i => i.IndexDescriptorInstances)
                            .Include(i => i.PropertyGroupInstance)
                            .ThenInclude(ti => ti.PropertyInstances)
                            .OrderBy(o => o.Name)
                            .Include(i => i.TitleTranslationInstances)
                            .Cast<T>()
                            .ToListAsync();
                    else
                        result = await TableDescriptors
                            .AsNoTracking()
                            .Include(i => i.TitleTranslationInstances)
                            .Cast<T>()
                            .ToListAsync();

                    return result;
                }

                else if (typeof(IFieldDescriptor).IsAssignableFrom(typeof(T)))
                {
                    // fullGraph adds the field's LookupInstance navigation.
                    if (fullGraph)
                        result = await FieldDescriptors.AsNoTracking().Include(i => i.LookupInstance).Cast<T>().ToListAsync();
                    else
                        result = await FieldDescriptors.AsNoTracking().Cast<T>().ToListAsync();

                    return result;
                }

                else if (typeof(IIndexDescriptor).IsAssignableFrom(typeof(T)))
                {
                    // fullGraph adds the index's owning TableInstance.
                    if (fullGraph)
                        result = await IndexDescriptors.AsNoTracking().Include(i => i.TableInstance).Cast<T>().ToListAsync();
                    else
                        result = await IndexDescriptors.AsNoTracking().Cast<T>().ToListAsync();

                    return result;
                }

                else if (typeof(IUserMarkExpression).IsAssignableFrom(typeof(T)))
                    return await UserMarkExpressions.AsNoTracking().Cast<T>().ToListAsync();

                else if (typeof(IUserMark).IsAssignableFrom(typeof(T)))
                    return await UserMarks.AsNoTracking().Cast<T>().ToListAsync();

                else if (typeof(ISumExpression).IsAssignableFrom(typeof(T)))
                    return await SumExpressions.AsNoTracking().Cast<T>().ToListAsync();

                else if (typeof(IRelationDescriptor).IsAssignableFrom(typeof(T)))
                {
                    // fullGraph loads the master and detail tables and indexes of each relation.
                    // IRelationDescriptor is tested here before the master and detail interfaces,
                    // so a T assignable to both is answered by this branch. The filtered path
                    // below tests master and detail first and throws for such a T.
                    if (fullGraph)
                        result = await RelationDescriptors.AsNoTracking()
                            .Include(i => i.MasterTableInstance)
                            .Include(i => i.DetailTableInstance)
                            .Include(i => i.MasterIndexInstance)
                            .Include(i => i.DetailIndexInstance)
                            .Cast<T>()
                            .ToListAsync();
                    else
                        result = await RelationDescriptors.AsNoTracking().Cast<T>().ToListAsync();

                    return result;
                }

                else if (typeof(IMasterRelationDescriptor).IsAssignableFrom(typeof(T)))
                    throw new NotSupportedException("Use GetMasterRelationsAsync(...) instead");

                else if (typeof(IDetailRelationDescriptor).IsAssignableFrom(typeof(T)))
                    throw new NotSupportedException("Use GetDetailRelationsAsync(...) instead");

                else if (typeof(IPersistedVariable).IsAssignableFrom(typeof(T)))
                {
                    // fullGraph adds value entries plus the property group and its properties.
                    if (fullGraph)
                        result = await PersistedVariables.AsNoTracking()
                            .Include(i => i.ValueEntries)
                            .Include(i => i.PropertyGroupInstance)
                            .ThenInclude(ti => ti.PropertyInstances)
                            .Cast<T>()
                            .ToListAsync();
                    else
                        result = await PersistedVariables.AsNoTracking().Cast<T>().ToListAsync();

                    return result;
                }

                else if (typeof(ICustomFunction).IsAssignableFrom(typeof(T)))
                {
                    // fullGraph adds the property group and its properties.
                    if (fullGraph)
                        result = await CustomFunctions.AsNoTracking()
                            .Include(i => i.PropertyGroupInstance)
                            .ThenInclude(ti => ti.PropertyInstances)
                            .Cast<T>()
                            .ToListAsync();
                    else
                        result = await CustomFunctions.AsNoTracking().Cast<T>().ToListAsync();

                    return result;
                }

                else if (typeof(ITenant).IsAssignableFrom(typeof(T)))
                    return await Tenants.AsNoTracking()
                        .Include(i => i.TitleTranslationInstances)
                        .Cast<T>()
                        .ToListAsync();
            }
            else
            {            
                // Filtered path: results are limited to rows whose TableObjectId equals
                // referenceObjectId. Table descriptors cannot be filtered this way and throw.
                if (typeof(ITableDescriptor).IsAssignableFrom(typeof(T)))
                    throw new NotSupportedException();

                else if (typeof(IFieldDescriptor).IsAssignableFrom(typeof(T)))
                {
                    // The lookup include is added before the filter, and the filter applies either
                    // way.
                    if (fullGraph)
                        result = await FieldDescriptors.AsNoTracking().Include(i => i.LookupInstance).Where(p => p.TableObjectId == referenceObjectId).Cast<T>().ToListAsync();
                    else
                        result = await FieldDescriptors.AsNoTracking().Where(p => p.TableObjectId == referenceObjectId).Cast<T>().ToListAsync();

                    return result;
                }

                else if (typeof(IIndexDescriptor).IsAssignableFrom(typeof(T)))
                {
                    // Both branches build the same query, so fullGraph has no effect on filtered
                    // index lists; the TableInstance include from the unfiltered path is not
                    // applied here.
                    if (fullGraph)
                        result = await IndexDescriptors.AsNoTracking().Where(p => p.TableObjectId == referenceObjectId).Cast<T>().ToListAsync();
                    else
                        result = await IndexDescriptors.AsNoTracking().Where(p => p.TableObjectId == referenceObjectId).Cast<T>().ToListAsync();

                    return result;
                }

                else if (typeof(IUserMarkExpression).IsAssignableFrom(typeof(T)))
                    return await UserMarkExpressions.AsNoTracking().Where(p => p.TableObjectId == referenceObjectId).Cast<T>().ToListAsync();

                else if (typeof(IUserMark).IsAssignableFrom(typeof(T)))
                    return await UserMarks.AsNoTracking().Where(p => p.TableObjectId == referenceObjectId).Cast<T>().ToListAsync();

                else if (typeof(ISumExpression).IsAssignableFrom(typeof(T)))
                    return await SumExpressions.AsNoTracking().Where(p => p.TableObjectId == referenceObjectId).Cast<T>().ToListAsync();

                else if (typeof(IMasterRelationDescriptor).IsAssignableFrom(typeof(T)))
                    throw new NotSupportedException("Use GetMasterRelationsAsync(...) instead");

                else if (typeof(IDetailRelationDescriptor).IsAssignableFrom(typeof(T)))
                    throw new NotSupportedException("Use GetDetailRelationsAsync(...) instead");

                else if (typeof(IRelationDescriptor).IsAssignableFrom(typeof(T)))
                    throw new NotSupportedException();

                else if (typeof(IPersistedVariable).IsAssignableFrom(typeof(T)))
                {
                    // Persisted variables can only be listed without a reference object id.
                    throw new NotSupportedException();
                }

                else if (typeof(ICustomFunction).IsAssignableFrom(typeof(T)))
                {
                    // Custom functions can only be listed without a reference object id.
                    throw new NotSupportedException();
                }

                else if (typeof(ITenant).IsAssignableFrom(typeof(T)))
                {
                    // Tenants can only be listed without a reference object id.
                    throw new NotSupportedException();
                }
            }

            // Reached only when T matched none of the interfaces on the chosen path. Callers then
            // get an empty sequence, so an unsupported T looks the same as an empty table.
            return Array.Empty<T>();
        }
    }
}
