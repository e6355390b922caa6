/*
 * Reads metadata records from the context's entity sets as detached lists, picking the set from
 * the interface that the requested type T implements. GetList first splits on whether a reference
 * id was given: without one it returns every row of the set, and with one it keeps only rows whose
 * TableObjectId equals it. The fullGraph flag then chooses how many related navigations are
 * eagerly loaded alongside each row. The type checks run in order, so a T implementing several of
 * these interfaces takes the first branch that matches.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Diagnostics;
using Microsoft.EntityFrameworkCore.Infrastructure;
using Microsoft.EntityFrameworkCore.Metadata;
using Microsoft.EntityFrameworkCore.Migrations;
using Microsoft.Extensions.Logging;

using log4net;



using braraVio.Data.Shared;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.SqlProvider;

using braraVio.Metadata.Shared;
using braraVio.Metadata.Contracts;

namespace braraVio.Metadata.SqlProvider
{
    public partial class MetadataDataContext: SharedDataContext
    {
        /// <summary>
        /// Results come from AsNoTracking queries, so the context does not track them and
        /// SaveChanges on this context ignores edits to them unless they are attached. ToList runs
        /// each query before returning, so the list stays usable after the context is disposed. Any
        /// T that no branch on the taken path matches falls through to an empty array instead of an
        /// error.
        /// </summary>
        public IEnumerable<T> GetList<T>(System.Guid? referenceObjectId = null, bool fullGraph = false)
        {
            // A null referenceObjectId means "all rows"; only the branches below accept it.
            if(!referenceObjectId.HasValue)
            {
                // IsAssignableFrom is true when T is the interface itself or any type implementing
                // it, so callers may ask either for the interface or for the entity class.
                if(typeof(ITableDescriptor).IsAssignableFrom(typeof(T)))
                {
                    if (fullGraph == false)
                    {
                        // The light table graph still loads the property group with its properties
                        // and the title translations, but not the fields or indexes.
                        return this.TableDescriptors.AsNoTracking().Include(i => i.PropertyGroupInstance).ThenInclude(ti => ti.PropertyInstances).Include(i => i.TitleTranslationInstances).Cast<T>().ToList();
                    }
                    else
                    {
                        // The full table graph adds the field and index collections to the light
                        // graph, which can make this the largest query in the method.
                        return this.TableDescriptors.AsNoTracking().Include(i => i.FieldDescriptorInstances).Include(i => i.IndexDescriptorInstances).Include(i => i.PropertyGroupInstance).ThenInclude(ti => ti.PropertyInstances).Include(i => i.TitleTranslationInstances).Cast<T>().ToList();
                    }
                }
                else if(typeof(IFieldDescriptor).IsAssignableFrom(typeof(T)))
                {
                    if (fullGraph == false)
                    {
                        // The light field list loads no navigations at all.
                        return this.FieldDescriptors.AsNoTracking().Cast<T>().ToList();
                    }
                    else
                    {
                        return this.FieldDescriptors.AsNoTracking().Include(i => i.LookupInstance).Cast<T>().ToList();
                    }
                }
                else if(typeof(IIndexDescriptor).IsAssignableFrom(typeof(T)))
                {
                    if (fullGraph == false)
                    {
                        // Unlike fields, the light index graph always brings the title
                        // translations.
                        return this.IndexDescriptors.AsNoTracking().Include(i => i.TitleTranslationInstances).Cast<T>().ToList();
                    }
                    else
                    {
                        // The full graph also loads each index's owning table.
                        return this.IndexDescriptors.AsNoTracking().Include(i => i.TableInstance).Include(i => i.TitleTranslationInstances).Cast<T>().ToList();
                    }
                }
                else if(typeof(IRelationDescriptor).IsAssignableFrom(typeof(T)))
                {
                    if (fullGraph == false)
                    {
                        return this.RelationDescriptors.AsNoTracking().Cast<T>().ToList();
                    }
                    else
                    {
                        // Loads both ends of each relation, the master and detail tables and their
                        // indexes, so callers can walk a relation without further queries.
                        return this.RelationDescriptors.AsNoTracking().Include(i => i.MasterTableInstance).Include(i => i.DetailTableInstance).Include(i => i.MasterIndexInstance).Include(i => i.DetailIndexInstance).Cast<T>().ToList();
                    }
                }
                else if(typeof(IPersistedVariable).IsAssignableFrom(typeof(T)))
                {
                    if (fullGraph == false)
                    {
                        return this.PersistedVariables.AsNoTracking().Cast<T>().ToList();
                    }
                    else
                    {
                        // The full graph loads the stored value entries together with the property
                        // group and its properties.
                        return this.PersistedVariables.AsNoTracking().Include(i => i.ValueEntries).Include(i => i.PropertyGroupInstance).ThenInclude(ti => ti.PropertyInstances).Cast<T>().ToList();
                    }
                }
                else if(typeof(ICustomFunction).IsAssignableFrom(typeof(T)))
                {
                    if (fullGraph == false)
                    {
                        return this.CustomFunctions.AsNoTracking().Cast<T>().ToList();
                    }
                    else
                    {
                        return this.CustomFunctions.AsNoTracking().Include(i => i.PropertyGroupInstance).ThenInclude(ti => ti.PropertyInstances).Cast<T>().ToList();
                    }
                }
                else if(typeof(ITenant).IsAssignableFrom(typeof(T)))
                {
                    // Tenants ignore fullGraph and always load their title translations.
                    return this.Tenants.AsNoTracking().Include(i => i.TitleTranslationInstances).Cast<T>().ToList();
                }
            }
            else
            {
                // With an id, only child records that carry a TableObjectId are served; the other
                // kinds throw NotSupportedException here.
                if(typeof(ITableDescriptor).IsAssignableFrom(typeof(T)))
                {
                    // Asking for tables by a reference id is rejected rather than answered with an
                    // empty list.
                    throw new NotSupportedException();
                }
                else if(typeof(IFieldDescriptor).IsAssignableFrom(typeof(T)))
                {
                    if(fullGraph == false)
                    {
                        // Example: passing a table's id returns only the fields whose
                        // TableObjectId equals it; an id that matches no table gives an empty
                        // list.
                        return this.FieldDescriptors.AsNoTracking().Where(p => p.TableObjectId == referenceObjectId).Cast<T>().ToList();
                    }
                    else
                    {
                        // This full graph also loads the property group with its properties, which
                        // the unfiltered full field list above does not.
                        return this.FieldDescriptors.AsNoTracking().Include(i => i.LookupInstance).Include(i => i.PropertyGroupInstance).ThenInclude(ti => ti.PropertyInstances).Where(p => p.TableObjectId == referenceObjectId).Cast<T>().ToList();
                    }
                }
                else if(typeof(IIndexDescriptor).IsAssignableFrom(typeof(T)))
                {
                    if(fullGraph == false)
                    {
                        // Include is placed before Where, and the filter still applies to the root
                        // rows only; the related rows of each match are loaded in full.
                        return this.IndexDescriptors.AsNoTracking().Include(i => i.TitleTranslationInstances).Where(p => p.TableObjectId == referenceObjectId).Cast<T>().ToList();
                    }
                    else
                    {
                        // The filtered full index graph adds the property group and its
                        // properties, which the unfiltered full index graph does not load.
                        return this.IndexDescriptors.AsNoTracking().Include(i => i.TableInstance).Include(i => i.PropertyGroupInstance).ThenInclude(ti => ti.PropertyInstances).Include(i => i.TitleTranslationInstances).Where(p => p.TableObjectId == referenceObjectId).Cast<T>().ToList();
                    }
                }
                else if(typeof(IRelationDescriptor).IsAssignableFrom(typeof(T)))
                {
                    throw new NotSupportedException();
                }
                else if(typeof(IMasterRelationDescriptor).IsAssignableFrom(typeof(T)))
                {
                    // The message points callers to a separate method for master relations of a
                    // table.
                    throw new NotSupportedException("Use GetMasterRelationsAsync(...) instead");
                }
                else if(typeof(IDetailRelationDescriptor).IsAssignableFrom(typeof(T)))
                {
                    throw new NotSupportedException("Use GetDetailRelationsAsync(...) instead");
                }
                else if(typeof(IUserMarkExpression).IsAssignableFrom(typeof(T)))
                {
                    // These three record kinds are only reachable with an id; without one they
                    // fall through to the empty array.
                    if(fullGraph == false)
                    {
                        return this.UserMarkExpressions.AsNoTracking().Where(p => p.TableObjectId == referenceObjectId).Cast<T>().ToList();
                    }
                    else
                    {
                        // The full graph of these three kinds adds only the TitleTranslations
                        // navigation.
                        return this.UserMarkExpressions.AsNoTracking().Include(i => i.TitleTranslations).Where(p => p.TableObjectId == referenceObjectId).Cast<T>().ToList();
                    }
                }
                else if(typeof(IUserMark).IsAssignableFrom(typeof(T)))
                {
                    if(fullGraph == false)
                    {
                        return this.UserMarks.AsNoTracking().Where(p => p.TableObjectId == referenceObjectId).Cast<T>().ToList();
                    }
                    else
                    {
                        return this.UserMarks.AsNoTracking().Include(i => i.TitleTranslations).Where(p => p.TableObjectId == referenceObjectId).Cast<T>().ToList();
                    }
                }
                else if(typeof(ISumExpression).IsAssignableFrom(typeof(T)))
                {
                    if(fullGraph == false)
                    {
                        return this.SumExpressions.AsNoTracking().Where(p => p.TableObjectId == referenceObjectId).Cast<T>().ToList();
                    }
                    else
                    {
                        return this.SumExpressions.AsNoTracking().Include(i => i.TitleTranslations).Where(p => p.TableObjectId == referenceObjectId).Cast<T>().ToList();
                    }
                }
                else if(typeof(IPersistedVariable).IsAssignableFrom(typeof(T)))
                {
                    // Variables, functions and tenants are only listed as whole sets; a reference
                    // id makes the call throw.
                    throw new NotSupportedException();
                }
                else if(typeof(ICustomFunction).IsAssignableFrom(typeof(T)))
                {
                    throw new NotSupportedException();
                }
                else if(typeof(ITenant).IsAssignableFrom(typeof(T)))
                {
                    throw new NotSupportedException();
                }
            }

            // Reached for unmatched types and for the unfiltered path's unlisted kinds;
            // Array.Empty returns a shared zero-length array, so no list is allocated.
            return Array.Empty<T>();
        }
    }
}
