/*
 * Reads and writes named "local" properties attached to a data entity by its ObjectId, using the
 * metadata DataContext that the legacy metadata context creates for that entity. GetLocalProperty
 * queries the Properties set directly. SetLocalProperty works through the entity's property group
 * instead: it loads the group together with its properties, creates and registers a new group when
 * none exists, then adds the value and saves through the same context. Each call opens its own
 * context and disposes it before returning, so nothing is shared between calls.
 */
namespace braraVio.Metadata.Extensions
{
    using System;
    using System.Data.Entity;
    using System.Linq;

    using Autofac;

    using braraVio.Common.ComponentModel;
    using braraVio.Data.Common.Entity;
    using braraVio.Data.Contracts.Entity;
    using braraVio.Metadata.Contracts;
    using braraVio.Metadata.Entity;


    public static class OrgEntityExtensions
    {
        public static IDataProperty GetLocalProperty(this IDataEntityBase entity, string propertyName)
        {
            using (var context =
                   ComponentFactory.GetService<ILegacyMetadataContext>()
                       .CreateSafeDataContext<braraVio.Metadata.Entity.DataContext>(entity))
            {
                // Matches on both the owning ObjectId and the name; if no property matches, the
                // result is null.
                return context.Properties.FirstOrDefault(
                    p => p.ReferenceObjectId == entity.ObjectId && p.Name == propertyName);
            }
        }

        public static void SetLocalProperty(this IDataEntityBase entity, string propertyName, object value)
        {
            using (var context =
                   ComponentFactory.GetService<ILegacyMetadataContext>().CreateSafeDataContext<braraVio.Metadata.Entity.DataContext>(entity))
            {
                var collection =
                    context.PropertyGroups.Where(p => p.ObjectId == entity.ObjectId)
                        .Include(i => i.InternalProperties)
                        .FirstOrDefault();
                if (collection == null)
                {
                    var metadataContext = (MetadataContext)ComponentFactory.GetService<IMetadataContext>();
                    // The TypedParameter hands the entity's ObjectId to the constructor's Guid
                    // parameter when Autofac resolves the new group.
                    collection = metadataContext.Scope.Resolve<OrgDataProperties>(new TypedParameter(typeof(Guid), entity.ObjectId));
                    collection.Name = DataProperties<braraVio.Metadata.Entity.DataContext>.CreateNameFor(entity.GetType(), entity.ObjectId, "LocalProperties");
                    // The new group is added to the same context that Save receives below.
                    context.PropertyGroups.Add(collection);
                }
                
                collection.Add(propertyName, value);
                collection.Save(context);
            }
        }
    }
}
