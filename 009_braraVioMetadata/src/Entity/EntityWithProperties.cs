/*
 * Base for data entities that carry a lazily loaded group of named properties next to their own
 * row. The Properties getter builds the group on first use and wires its change events to
 * IsModified, so editing a property marks the owning entity dirty. Loading reloads the entity row
 * through Entity Framework and then drops or replaces the cached group. Save sets the entity's
 * tracked state and saves the group into the same context, and the caller commits it.
 */
using System;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data.Entity;
using System.Data.Common;
using System.Linq;
using System.Threading.Tasks;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Messages;

namespace braraVio.Metadata.Entity
{
    public abstract class EntityWithProperties :
        DataEntityWithModificationInfo,
        IEntityWithProperties
    {
        /// <summary>
        /// Null until Properties is first read or the async load runs; the sync load resets it to
        /// null so the next read rebuilds it from the store.
        /// </summary>
        protected OrgDataProperties InternalDataProperties;

        public override bool IsModified
        {
            // A change only inside the property collection still counts as a modification of the
            // entity, so Save takes its Modified branch.
            get => base.IsModified || InternalDataProperties?.IsCollectionDirty == true;
            set => base.IsModified = value;
        }

        [NotMapped]
        public virtual IDataProperties Properties
        {
            get
            {
                if (InternalDataProperties == null)
                {
                    // The group is keyed by this entity's ObjectId and is reused by later reads
                    // until a reload clears it.
                    InternalDataProperties = new OrgDataProperties(ObjectId);
                    InternalDataProperties.Refresh();

                    // Both handlers go through the IsModified setter, so any property edit or
                    // collection change flags the owner.
                    InternalDataProperties.PropertyChanged += (sender, args) => IsModified = true;
                    InternalDataProperties.CollectionChanged += (sender, args) => IsModified = true;

                    // UniqueId 0 means the group has no stored row yet; it is then named from this
                    // type, ObjectId and "Properties".
                    if (InternalDataProperties.UniqueId == 0)
                    {
                        InternalDataProperties.Name = DataProperties<DataContext>.CreateNameFor(GetType(), ObjectId, "Properties");
                    }
                }

                return InternalDataProperties;
            }
        }

        public IPropertyGroup PropertyGroup => throw new NotSupportedException();

        public IDataProperty AddProperty(IDataProperty property) => throw new NotImplementedException();

        public IDataProperty AddProperty(string name, object value) => throw new NotImplementedException();

        public void ClearProperties()
        {
            // Goes through Properties, so a group not yet built is created and loaded first, then
            // cleared.
            Properties.Clear();
        }

        public void RemoveProperty(IDataProperty property) => throw new NotImplementedException();

        public void RemoveProperty(string name) => throw new NotImplementedException();

        protected override T LoadFromDatastore<T>(Guid objectId, DbContext context, bool recursive = false)
        {
            ObjectId = objectId;

            // Setting Unchanged attaches this instance to the context so Reload can overwrite its
            // fields from the row with that ObjectId.
            context.Entry(this).State = EntityState.Unchanged;
            context.Entry(this).Reload();

            // The cached group holds the old state; disposing and nulling it makes the next
            // Properties read load it afresh.
            InternalDataProperties?.Dispose();
            InternalDataProperties = null;

            return (T)(object)this;
        }

        protected override async Task<T> LoadFromDatastoreAsync<T>(Guid objectId, DbContext context,
            bool recursive = false)
        {
            ObjectId = objectId;

            context.Entry(this).State = EntityState.Unchanged;
            await context.Entry(this).ReloadAsync();

            // Unlike the sync path, the group is rebuilt at once; its constructor blocks until it
            // has loaded through the same context.
            InternalDataProperties?.Dispose();
            InternalDataProperties = new OrgDataProperties(objectId, context);

            return (T)(object)this;
        }

        public override void Save<TContext>(TContext context)
        {
            Guard.ArgumentNotNull(context, "DataContext");

            if (!CanUpdate)
                throw new UnauthorizedAccessException(Resources.Error_PermissionCantUpdate);

            // A zero UniqueId means the row was never stored, so the entity is inserted; otherwise
            // it is updated only when it or its properties changed.
            if (UniqueId == 0)
            {
                Logger.Debug($"Adding entity {ObjectId} to the data store");
                context.Entry(this).State = EntityState.Added;
            }
            else if (IsModified)
            {
                Logger.Debug($"Modifying entity {ObjectId}");

                // Detach from local cache since we use the same context for both sides.
                var entity = context.Set(GetType()).Local.Cast<IDataEntityBase>().FirstOrDefault(p => p.ObjectId == ObjectId);

                // Entity Framework cannot track two instances with the same key, so another cached
                // instance with this ObjectId is detached before this one is marked Modified.
                if (entity != null)
                {
                    context.Entry(entity).State = EntityState.Detached;
                }
                
                // .. and add modified set attached to context
                context.Entry(this).State = EntityState.Modified;
            }

            // Runs in every branch, even when the entity itself is unchanged; nothing is written
            // until the caller calls SaveChanges on the context.
            InternalDataProperties?.Save(context);
        }

        public virtual async Task SaveAsync<TContext>(TContext context, DbCommand command) where TContext : DbContext
        {
            await base.SaveAsync(context, command, SaveAssociatedAsync<TContext>, false);
        }

        protected virtual async Task SaveAssociatedAsync<TContext>(TContext context) where TContext : DbContext
        {
            // Never-loaded groups, and empty groups with no removals, skip the stored-procedure round trip.
            if (InternalDataProperties != null &&
                (InternalDataProperties.Any() || InternalDataProperties.IsCollectionDirty))
                await InternalDataProperties.SaveAsync(context);
        }

        protected EntityWithProperties() { }

        protected EntityWithProperties(Guid objectId) : base(objectId) { }

        ~EntityWithProperties()
        {
            InternalDataProperties?.Dispose();
        }
    }
}
