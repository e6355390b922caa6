/*
 * Adds metadata lookups to the data context: existence checks, lookup by key or by name, and
 * read-only loads of binary objects, custom functions and the relations of a master table. Most
 * generic methods pick a set by testing T against the four descriptor families (field, table,
 * index, relation) in that fixed order. ExistsAsync, Find and FindAsync hand any other T to the
 * base context, while the name lookups return default. The Get methods use AsNoTracking, so the
 * entities they return are detached from the context, and a fullGraph flag decides whether
 * navigation instances are loaded with them.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Microsoft.EntityFrameworkCore;
using braraVio.Common.Diagnostics;
using braraVio.Data.Shared;
using braraVio.Data.SqlProvider;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Shared;

namespace braraVio.Metadata.SqlProvider
{
    public partial class MetadataDataContext : SharedDataContext
    {
        /// <summary>
        /// Matches when T implements the descriptor interface or derives from the descriptor class,
        /// so subclasses of FieldDescriptor also land in the field branch. Within each family the
        /// lookup key is picked in a fixed order: both keys when checkBoth is set, otherwise
        /// objectId, otherwise name.
        /// </summary>
        public override async Task<bool> ExistsAsync<T>(Guid? objectId, string name, bool checkBoth = false, bool configureAwait = false)
        {
            // An empty name counts as absent here, so a call with a null objectId and "" is
            // rejected instead of querying for empty names.
            if (!objectId.HasValue && string.IsNullOrEmpty(name))
                throw new ArgumentNullException(null, "Either objectId or name must be set");


            if (typeof(IFieldDescriptor).IsAssignableFrom(typeof(T)) ||
                typeof(FieldDescriptor).IsAssignableFrom(typeof(T)))
            {
                // With checkBoth, a row counts only if both ObjectId and Name match, and each
                // value is passed to Guard before the query runs.
                if (checkBoth)
                {
                    Guard.ArgumentNotNull(objectId, nameof(objectId));
                    Guard.ArgumentNotNull(name, nameof(name));
                    return await FieldDescriptors.AnyAsync(p => p.ObjectId == objectId.Value && p.Name == name)
                        .ConfigureAwait(configureAwait);
                }
                // Without checkBoth, a supplied objectId wins and the name is ignored: objectId X
                // with name "Orders" returns true for any field whose ObjectId is X, whatever its
                // name.
                if (objectId.HasValue)
                    return await FieldDescriptors.AnyAsync(p => p.ObjectId == objectId.Value)
                        .ConfigureAwait(configureAwait);
                // Reached only when objectId is null, so the check above guarantees that name is
                // non-empty here.
                return await FieldDescriptors.AnyAsync(p => p.Name == name)
                    .ConfigureAwait(configureAwait);
            }
            if (typeof(ITableDescriptor).IsAssignableFrom(typeof(T)) ||
                typeof(TableDescriptor).IsAssignableFrom(typeof(T)))
            {
                if (checkBoth)
                {
                    Guard.ArgumentNotNull(objectId, nameof(objectId));
                    Guard.ArgumentNotNull(name, nameof(name));
                    return await TableDescriptors.AnyAsync(p => p.ObjectId == objectId.Value && p.Name == name)
                        .ConfigureAwait(configureAwait);
                }

                if (objectId.HasValue)
                    return await TableDescriptors.AnyAsync(p => p.ObjectId == objectId.Value)
                        .ConfigureAwait(configureAwait);

                return await TableDescriptors.AnyAsync(p => p.Name == name)
                    .ConfigureAwait(configureAwait);
            }
            if (typeof(IIndexDescriptor).IsAssignableFrom(typeof(T)) ||
                typeof(IndexDescriptor).IsAssignableFrom(typeof(T)))
            {
                if (checkBoth)
                {
                    Guard.ArgumentNotNull(objectId, nameof(objectId));
                    Guard.ArgumentNotNull(name, nameof(name));
                    return await IndexDescriptors.AnyAsync(p => p.ObjectId == objectId.Value && p.Name == name)
                        .ConfigureAwait(configureAwait);
                }

                if (objectId.HasValue)
                    return await IndexDescriptors.AnyAsync(p => p.ObjectId == objectId.Value)
                        .ConfigureAwait(configureAwait);
                return await IndexDescriptors.AnyAsync(p => p.Name == name)
                    .ConfigureAwait(configureAwait);
            }

            if (typeof(IRelationDescriptor).IsAssignableFrom(typeof(T)) ||
                typeof(RelationDescriptor).IsAssignableFrom(typeof(T)))
            {
                if (checkBoth)
                {
                    Guard.ArgumentNotNull(objectId, nameof(objectId));
                    Guard.ArgumentNotNull(name, nameof(name));
                    return await RelationDescriptors.AnyAsync(p => p.ObjectId == objectId.Value && p.Name == name)
                        .ConfigureAwait(configureAwait);
                }
                if (objectId.HasValue)
                {
                    return await RelationDescriptors.AnyAsync(p => p.ObjectId == objectId.Value)
                        .ConfigureAwait(configureAwait);
                }

                return await RelationDescriptors.AnyAsync(p => p.Name == name)
                    .ConfigureAwait(configureAwait);
            }
            // Types outside the four descriptor families are delegated to the base context.
            return await base.ExistsAsync<T>(objectId, name, checkBoth, false);
        }

        /// <summary>
        /// The test runs the other way from ExistsAsync: it matches when T is the descriptor class
        /// or any type that class can be assigned to. Because the branches are checked in order, a
        /// T that all four classes share, such as object, always reaches FieldDescriptors. The cast
        /// through object is what lets the entity be returned as the generic T.
        /// </summary>
        public override T Find<T>(Guid objectId)
        {
            // DbSet.Find looks up by primary key and returns null when no row has that key.
            if (typeof(T).IsAssignableFrom(typeof(FieldDescriptor)))
                return (T) ((object) FieldDescriptors.Find(objectId));
            if (typeof(T).IsAssignableFrom(typeof(TableDescriptor)))
                return (T)((object)TableDescriptors.Find(objectId));
            if (typeof(T).IsAssignableFrom(typeof(IndexDescriptor)))
                return (T)((object)IndexDescriptors.Find(objectId));
            if (typeof(T).IsAssignableFrom(typeof(RelationDescriptor)))
                return (T)((object)RelationDescriptors.Find(objectId));
            return base.Find<T>(objectId);
        }

        /// <summary>
        /// Same dispatch and branch order as Find, but each set is queried with FindAsync.
        /// </summary>
        public override async Task<T> FindAsync<T>(Guid objectId)
        {
            if (typeof(T).IsAssignableFrom(typeof(FieldDescriptor)))
                return (T) (object)(await FieldDescriptors.FindAsync(objectId));
            if (typeof(T).IsAssignableFrom(typeof(TableDescriptor)))
                return (T)(object)(await TableDescriptors.FindAsync(objectId));
            if (typeof(T).IsAssignableFrom(typeof(IndexDescriptor)))
                return (T)(object)(await IndexDescriptors.FindAsync(objectId));
            if (typeof(T).IsAssignableFrom(typeof(RelationDescriptor)))
                return (T)(object)(await RelationDescriptors.FindAsync(objectId));
            return await base.FindAsync<T>(objectId);
        }

        /// <summary>
        /// referenceObjectId narrows the match by parent: fields and indexes filter on
        /// TableObjectId, relations on MasterTableObjectId, and tables ignore it. No ordering is
        /// applied, so if several rows share a name, which one FirstOrDefault returns is not
        /// defined. Unmatched types get default(T) rather than a base lookup.
        /// </summary>
        public virtual T FindByName<T>(string name, Guid? referenceObjectId = null)
        {
            if (typeof (T).IsAssignableFrom(typeof (FieldDescriptor)))
            {
                if(referenceObjectId == null)
                    return (T) (object) FieldDescriptors.FirstOrDefault(p => p.Name == name);
                return (T) (object) FieldDescriptors.FirstOrDefault(p => p.Name == name && p.TableObjectId == referenceObjectId.Value);
            }
            // Table names are matched globally, so any referenceObjectId passed in has no effect
            // on this branch.
            if (typeof (T).IsAssignableFrom(typeof (TableDescriptor)))
                return (T) (object) TableDescriptors.FirstOrDefault(p => p.Name == name);
            if (typeof (T).IsAssignableFrom(typeof (IndexDescriptor)))
            {
                if(referenceObjectId == null)
                    return (T) (object) IndexDescriptors.FirstOrDefault(p => p.Name == name);
                return (T) (object) IndexDescriptors.FirstOrDefault(p => p.Name == name && p.TableObjectId == referenceObjectId.Value);
            }
            if (typeof(T).IsAssignableFrom(typeof(RelationDescriptor)))
            {
                if(referenceObjectId == null)
                    return (T) (object) RelationDescriptors.FirstOrDefault(p => p.Name == name);
                return (T) (object) RelationDescriptors.FirstOrDefault(p => p.Name == name && p.MasterTableObjectId == referenceObjectId.Value);
            }
            return default(T);
        }

        /// <summary>
        /// Async counterpart of FindByName with the same branch order and the same parent filters.
        /// </summary>
        public virtual async Task<T> FindByNameAsync<T>(string name, Guid? referenceObjectId = null)
        {
            T result;
            if (typeof (T).IsAssignableFrom(typeof (FieldDescriptor)))
            {
                if (referenceObjectId == null)
                    result = (T) (object) await FieldDescriptors.FirstOrDefaultAsync(p => p.Name == name);
                else
                    result = (T) (object) await FieldDescriptors.FirstOrDefaultAsync(p => p.Name == name && p.TableObjectId == referenceObjectId.Value);
                return result;
            }
            if (typeof (T).IsAssignableFrom(typeof (TableDescriptor)))
                return (T) (object) await TableDescriptors.FirstOrDefaultAsync(p => p.Name == name);
            if (typeof (T).IsAssignableFrom(typeof (IndexDescriptor)))
            {
                if (referenceObjectId == null)
                    result = (T) (object) await IndexDescriptors.FirstOrDefaultAsync(p => p.Name == name);
                else
                    result = (T) (object) await IndexDescriptors.FirstOrDefaultAsync(p => p.Name == name && p.TableObjectId == referenceObjectId.Value);
                return result;
            }
            if (typeof (T).IsAssignableFrom(typeof (RelationDescriptor)))
            {
                if (referenceObjectId == null)
                    result = (T) (object) await RelationDescriptors.FirstOrDefaultAsync(p => p.Name == name);
                else
                    result = (T) (object) await RelationDescriptors.FirstOrDefaultAsync(p => p.Name == name && p.MasterTableObjectId == referenceObjectId.Value);
                return result;
            }
            // Types outside the four descriptor families resolve to default(T), for example null
            // for a reference type.
            return await Task.Run(() => default(T));
        }
        /// <summary>
        /// Loads one binary object by ObjectId without change tracking, so edits to the result are
        /// not saved unless it is attached again. Returns null when nothing matches.
        /// </summary>
        public IBinaryObject GetBinaryObject(Guid objectId, bool fullGraph)
        {
            if (!fullGraph)
                return BinaryObjects.AsNoTracking().FirstOrDefault(p => p.ObjectId == objectId);
            // fullGraph also loads PropertyGroupInstance in the same query. Without it, that
            // navigation is left unloaded.
            return
                BinaryObjects.AsNoTracking().Include(i => i.PropertyGroupInstance)
                    .FirstOrDefault(p => p.ObjectId == objectId);
        }

        /// <summary>
        /// Same query as GetBinaryObject, run asynchronously. Callers must pass fullGraph here,
        /// while the custom function methods default it to true.
        /// </summary>
        public async Task<IBinaryObject> GetBinaryObjectAsync(Guid objectId, bool fullGraph)
        {
            BinaryObject result;
            if (fullGraph)
                result = await BinaryObjects.AsNoTracking().Include(i => i.PropertyGroupInstance)
                    .FirstOrDefaultAsync(p => p.ObjectId == objectId);
            else
                result = await BinaryObjects.AsNoTracking().FirstOrDefaultAsync(p => p.ObjectId == objectId);
            return result;
        }

        /// <summary>
        /// Same no-tracking pattern as GetBinaryObject for custom functions, but fullGraph defaults
        /// to true, so PropertyGroupInstance is loaded unless the caller opts out.
        /// </summary>
        public ICustomFunction GetCustomFunction(Guid objectId, bool fullGraph=true)
        {
            if (!fullGraph)
                return CustomFunctions.AsNoTracking().FirstOrDefault(p => p.ObjectId == objectId);
            return CustomFunctions.AsNoTracking().Include(i => i.PropertyGroupInstance).FirstOrDefault(p => p.ObjectId == objectId);
        }

        /// <summary>
        /// Async twin of GetCustomFunction with the same default for fullGraph.
        /// </summary>
        public async Task<ICustomFunction> GetCustomFunctionAsync(Guid objectId, bool fullGraph=true)
        {
            CustomFunction result;
            if (fullGraph)
                result = await CustomFunctions.AsNoTracking().Include(i => i.PropertyGroupInstance).FirstOrDefaultAsync(p => p.ObjectId == objectId);
            else
                result = await CustomFunctions.AsNoTracking().FirstOrDefaultAsync(p => p.ObjectId == objectId);
            return result;
        }
        /// <summary>
        /// Returns every relation whose master table is referenceObjectId, that is, the relations
        /// leading to its detail tables. The result is an empty list, not null, when none exist.
        /// </summary>
        public async Task<IEnumerable<IRelationDescriptor>> GetDetailRelationsAsync(Guid referenceObjectId, bool fullGraph = false)
        {
            List<RelationDescriptor> result;
            // The full graph brings in both table instances and both index instances of each
            // relation. Without it, those four navigations stay unloaded on the detached results.
            if (fullGraph)
            {
                result = await RelationDescriptors.AsNoTracking()
                    .Include(i => i.MasterTableInstance)
                    .Include(i => i.DetailTableInstance)
                    .Include(i => i.MasterIndexInstance)
                    .Include(i => i.DetailIndexInstance)
                    .Where(p => p.MasterTableObjectId == referenceObjectId)
                    .ToListAsync();
            }
            else
                result = await RelationDescriptors.AsNoTracking()
                    .Where(p => p.MasterTableObjectId == referenceObjectId)
                    .ToListAsync();
            return result;
        }
    }
}
