/*
 * Keeps the layout properties tied to one reference id as an in-memory list that is filled lazily
 * from the design database. Lookups and Contains check the list first and, unless refresh is
 * suppressed, query a DesignDataContext resolved from a child Autofac scope, adding any rows they
 * find. Removals move entries into a deleted set, which Refresh, Contains and enumeration use to
 * keep those rows out. Save marks deleted entries Deleted, new entries (UniqueId 0) Added and the
 * rest Modified on a caller's context. SuppressRefresh turns all database access off, so every
 * read then sees only the in-memory list.
 */
using Autofac;
using Autofac.Core;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Entity;
using braraVio.Data.Common.Extensions;
using braraVio.Data.Contracts.Collections;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Design.Contracts;
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data.Entity.Core.Objects;
using System.Linq;
using System.Threading.Tasks;

namespace braraVio.Desktop.Design.Data.Model
{
    public class LayoutProperties : ILayoutProperties
    {
        private static readonly log4net.ILog _logger = LoggerExtensions.Logger(typeof(LayoutProperties));
        /// <summary>
        /// Held as an int rather than a bool so the IsReadOnly setter can swap it with
        /// Interlocked.Exchange; 1 means an Add or Remove is in progress.
        /// </summary>
        private int _readOnly;
        /// <summary>
        /// Created on first use through DeletedElements; Refresh and Save read the field with a
        /// null check, so they do not create it.
        /// </summary>
        private HashSet<IDataProperty> _deletedElements;
        private ILifetimeScope _scope;
        /// <summary>
        /// When true, Count, Contains, GetEnumerator, Refresh and the Guid indexer use only the
        /// in-memory list and never open a data context.
        /// </summary>
        private bool _suppressRefresh;
        private event System.Collections.Specialized.NotifyCollectionChangedEventHandler _collectionChanged;
        public  event System.Collections.Specialized.NotifyCollectionChangedEventHandler CollectionChanged
        {
            add => this._collectionChanged += value;
            remove => this._collectionChanged -= value;
        }

        protected void OnCollectionChanged(System.Collections.Specialized.NotifyCollectionChangedEventArgs args) =>
            this._collectionChanged?.Invoke(this, args);

        protected void OnPropertyAdded(IList addedItems) =>
            this.OnCollectionChanged(new System.Collections.Specialized.NotifyCollectionChangedEventArgs(
                System.Collections.Specialized.NotifyCollectionChangedAction.Add, addedItems));

        protected void OnPropertyRemoved(IList removedItems) =>
            this.OnCollectionChanged(new System.Collections.Specialized.NotifyCollectionChangedEventArgs(
                System.Collections.Specialized.NotifyCollectionChangedAction.Remove, removedItems));

        /// <summary>
        /// The lookup checks the list first and refreshes only on a miss. An empty list throws at
        /// once, before any database query.
        /// </summary>
        public IDataProperty this[Guid objectId]
        {
            get
            {
                if (this.PropertyElements.Count == 0)
                    throw new EntityNotFoundException(objectId);
                var property = this.PropertyElements.FirstOrDefault(p => p.ObjectId == objectId);
                if (property != null)
                    return property;
                if (!this._suppressRefresh)
                {
                    // This also fills the list with every other row of the element, not only
                    // the one asked for; rows already held or removed earlier are skipped.
                    Refresh();

                    property = this.PropertyElements.FirstOrDefault(p => p.ObjectId == objectId);
                    if (property != null)
                        return property;
                }
                throw new EntityNotFoundException(objectId);
            }
        }

        /// <summary>
        /// Matches by ObjectId against the in-memory list only and never refreshes, so a stored row
        /// that has not been loaded yet is reported as not found.
        /// </summary>
        public IDataProperty this[IDataProperty property]
        {
            get
            {
                property = Guard.ArgumentNotNull(property, nameof(property));
                
                if (this.PropertyElements.Count == 0)
                    throw new EntityNotFoundException(property);
                
                var match = this.PropertyElements.FirstOrDefault(p => p.ObjectId == property.ObjectId);
                if (match != null)
                    return match;

                throw new EntityNotFoundException(property);
            }
        }

        /// <summary>
        /// Names are compared with OrdinalIgnoreCase, so "Width" finds "width". The search covers
        /// only the in-memory list.
        /// </summary>
        public IDataProperty this[string name]
        {
            get
            {
                if (this.PropertyElements.Count == 0)
                    throw new EntityNotFoundException(name);
                var property = this.PropertyElements.FirstOrDefault(p =>
                    p.Name.Equals(name, StringComparison.OrdinalIgnoreCase));
                if (property != null)
                    return property;
                throw new EntityNotFoundException(name);
            }
        }

        public int Count
        {
            get
            {
                if (this._suppressRefresh)
                    return PropertyElements?.Count ?? 0;

                using (var context = this.CreateSafeDataContext())
                {
                    // The count is the database rows for this element, plus unsaved entries
                    // (UniqueId 0), minus removed stored ones. Example: 5 rows, 2 new, 1 removed gives 6.
                    return context.Set<DataProperty>()
                               .Count(p => p.ReferenceObjectId == ReferenceObjectId) +
                           this.PropertyElements.Count(p => p.UniqueId == 0) -
                           (DeletedElements?.OfType<DataProperty>().Count(p => p.UniqueId != 0) ?? 0);
                }
            }
        }

        /// <summary>
        /// Looks only at the in-memory list: an entry counts if it has never been saved (UniqueId
        /// 0) or has its IsModified flag set. Removals waiting in the deleted set do not count.
        /// </summary>
        public bool HasPendingChanges
        {
            get { return this.PropertyElements.Any(p => p.UniqueId == 0 || p.IsModified == true); }
        }

        public bool IsReadOnly
        {
            get { return this._readOnly != 0; }
            protected set { System.Threading.Interlocked.Exchange(ref this._readOnly, value ? 1 : 0); }
        }

        /// <summary>
        /// Returns the live list itself, so stored rows that have not been loaded are left out,
        /// unlike GetEnumerator.
        /// </summary>
        public IEnumerable<IDataProperty> Properties
        {
            get
            {
                return PropertyElements;
            }
        }

        public ICollection<DataProperty> PropertyElements { get; set; }

        [Column("ReferenceObjectId")]
        public Guid ReferenceObjectId { get; set; }

        public void Add(IDataEntityBase entity)
        {
            Add(Guard.ArgumentIsOfType<IDataProperty>(entity));
        }

        /// <summary>
        /// An entry with an empty ReferenceObjectId takes this collection's id, and any other id is
        /// rejected. Re-adding an entry that was removed takes it out of the deleted set, so a
        /// later Save marks it Added or Modified instead of Deleted.
        /// </summary>
        public void Add(IDataProperty item)
        {
            _logger.Debug("Adding property to collection");
            var property = Guard.ArgumentIsOfType<DataProperty>(item);
            if (property.ReferenceObjectId == Guid.Empty)
                property.ReferenceObjectId = ReferenceObjectId;
            else if (property.ReferenceObjectId != ReferenceObjectId)
                throw new ArgumentException(
                    $"Invalid reference: {property.ObjectId}; expected: {ReferenceObjectId}");
            try
            {
                // Stays true only while the list is changed; the finally block resets it even if
                // Add or the event handler throws.
                IsReadOnly = true;

                var deleted = this.DeletedElements.FirstOrDefault(p => p.ObjectId == property.ObjectId);
                if (deleted != null)
                    this.DeletedElements.Remove(deleted);
                
                PropertyElements.Add(property);
                OnPropertyAdded(new[] { property });
            }
            finally
            {
                IsReadOnly = false;
            }
        }

        /// <summary>
        /// The entry is resolved from the scope with the reference id and the name as typed
        /// parameters, then passed through Add, so it gets the same reference check and event.
        /// </summary>
        public void Add(string name, object value)
        {
            var property = this.Scope.Resolve<IDataProperty>(new TypedParameter(typeof(Guid),ReferenceObjectId), new TypedParameter(typeof(string),name));
            property.Value = value;
            Add(property);
        }
        
        /// <summary>
        /// Dropping the deleted set as well means a later Save deletes nothing. Stored rows still
        /// count in Count and come back through GetEnumerator, because those read the database.
        /// </summary>
        public void Clear()
        {
            PropertyElements.Clear();
            DeletedElements?.Clear();
        }

        /// <summary>
        /// On a database hit the row is added to the in-memory list as a side effect. A row whose
        /// id is in the deleted set is reported as absent and is not loaded.
        /// </summary>
        public bool Contains(Guid objectId)
        {
            if (this.PropertyElements.Any(p => p.ObjectId == objectId))
                return true;
            if (this._suppressRefresh)
                return false;
            
            using (var context = this.CreateSafeDataContext())
            {
                var property = context.Set<DataProperty>()
                    .FirstOrDefault(p => p.ReferenceObjectId == ReferenceObjectId && p.ObjectId == objectId);
                if (property == null || this.DeletedElements?.Any(p => p.ObjectId == objectId) == true)
                    return false;
                this.PropertyElements.Add(property);
                return true;
            }
        }

        public bool Contains(string name)
        {
            if (this.PropertyElements.Any(p =>
                p.Name.Equals(name, StringComparison.OrdinalIgnoreCase)))
                return true;
            if (this._suppressRefresh)
                return false;
            
            using (var context = this.CreateSafeDataContext())
            {
                var property = context.Set<DataProperty>()
                    .FirstOrDefault(p => p.ReferenceObjectId == ReferenceObjectId && p.Name == name);
                // Like Contains by id, this looks at the deleted set, so a removed entry
                // is not loaded again by name.
                if (property == null || this.DeletedElements?.Any(p => p.ObjectId == property.ObjectId) == true)
                    return false;
                this.PropertyElements.Add(property);
                return true;
            }
        }

        /// <summary>
        /// Only the ObjectId is used, so a different instance with the same id counts as contained.
        /// </summary>
        public bool Contains(IDataProperty item)
        {
            item = Guard.ArgumentNotNull(item, nameof(item));
            return Contains(item.ObjectId);
        }

        public void CopyTo(IDataProperty[] array, int arrayIndex)
        {
            throw new NotSupportedException();
        }

        public IDataProperty Create(string name)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Unlike the Guid indexer, this returns null when nothing matches. Refresh returns early
        /// while refresh is suppressed, so in that state the search covers only the list.
        /// </summary>
        public IDataProperty Find(Guid objectId)
        {
            var property = PropertyElements.FirstOrDefault(p => p.ObjectId == objectId);
            if (property != null)
                return property;
            Refresh();
            return PropertyElements.FirstOrDefault(p => p.ObjectId == objectId);
        }

        /// <summary>
        /// With refresh suppressed, this is the list minus the deleted set. Otherwise the stored
        /// rows are loaded with ToList before the context is disposed, merged with the list so
        /// unsaved entries are included, and filtered by the deleted set.
        /// </summary>
        public IEnumerator<IDataProperty> GetEnumerator()
        {
            if (this._suppressRefresh)
                return this.PropertyElements.Except(this.DeletedElements).GetEnumerator();
            
            using (var context = this.CreateSafeDataContext())
            {
                return context.Set<DataProperty>()
                    .Where(p => p.ReferenceObjectId == ReferenceObjectId)
                    .ToList()
                    .Union(this.PropertyElements)
                    .Distinct()
                    .Except(this.DeletedElements)
                    .GetEnumerator();
            }
        }
    
        public void Refresh(bool enforceRefresh = false)
        {
            if (this._suppressRefresh)
                return;
            
            using (var context = this.CreateSafeDataContext())
            {
                // Except compares the loaded rows with the in-memory list by instance, so the id
                // checks below are what stop duplicates and keep removed rows out.
                foreach (var property in context.Set<DataProperty>()
                             .Where(p => p.ReferenceObjectId == ReferenceObjectId)
                             .ToList()
                             .Except(this.PropertyElements))
                {
                    if (this.PropertyElements.Any(p => p.ObjectId == property.ObjectId))
                        continue;
                    if (this._deletedElements?.Any(p => p.ObjectId == property.ObjectId) == true)
                        continue;
                    this.PropertyElements.Add(property);
                }
            }
        }

        public bool Remove(IDataEntityBase entity)
        {
            return Remove((IDataProperty)Guard.ArgumentIsOfType<DataProperty>(entity));
        }

        /// <summary>
        /// The stored instance with the matching ObjectId is removed, not the argument itself. It
        /// is added to the deleted set so Save can mark it Deleted.
        /// </summary>
        public bool Remove(IDataProperty item)
        {
            item = Guard.ArgumentNotNull(item, nameof(item));
            try
            {
                IsReadOnly = true;
                var property = this.PropertyElements.FirstOrDefault(p => p.ObjectId == item.ObjectId);
                if (property == null)
                    return true;
                var result = PropertyElements.Remove(property);
                this.DeletedElements.Add(property);
                return result;
            }
            finally
            {
                IsReadOnly = false;
                OnPropertyRemoved(new[] { item });
            }
        }

        /// <summary>
        /// Contains runs first so a stored row that was never loaded is pulled into the list and
        /// can be moved to the deleted set. An id that is unknown or already removed returns true
        /// with no event.
        /// </summary>
        public bool Remove(Guid objectId)
        {
            try
            {
                if (!Contains(objectId))
                    return true;
                IsReadOnly = true;
                var dataProperty = this.PropertyElements.FirstOrDefault(p => p.ObjectId == objectId);
                if (dataProperty == null)
                    return true;
                var result = PropertyElements.Remove(dataProperty);
                this.DeletedElements.Add(dataProperty);
                OnPropertyRemoved(new[] { dataProperty });
                return result;
            }
            finally
            {
                IsReadOnly = false;
            }
        }

        public void Save()
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// The list is copied with ToList before the loop, so Entry calls cannot change the
        /// collection while it is being walked. IsModified is cleared as each entry is attached,
        /// before any SaveChanges runs.
        /// </summary>
        internal void Save<TContext>(TContext context, bool saveChanges)
            where TContext : System.Data.Entity.DbContext
        {
            if (this._deletedElements?.Any() == true)
                foreach (var prop in this._deletedElements)
                    context.Entry(prop).State = System.Data.Entity.EntityState.Deleted;
            foreach (var prop in this.PropertyElements.ToList())
            {
                context.Entry(prop).State = prop.UniqueId == 0
                    ? System.Data.Entity.EntityState.Added
                    : System.Data.Entity.EntityState.Modified;
                prop.IsModified = false;
            }

            // With saveChanges false the caller owns the context and must save it; the deleted set
            // is cleared here only after a save succeeds.
            if (saveChanges)
            {
                context.SaveChanges();
                this._deletedElements?.Clear();
            }
        }

        public Task SaveAsync()
        {
            throw new NotSupportedException();
        }

        Task IDataCollection.SaveAsync<TContext>(TContext context)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Returns the previous flag, so a caller can set it back after a batch of work done
        /// without database access.
        /// </summary>
        public bool SuppressRefresh(bool suppress)
        {
            var current = this._suppressRefresh;
            this._suppressRefresh = suppress;
            return current;
        }

        public LayoutProperties(Guid referenceObjectId, ICollection<DataProperty> properties)
        {
            properties = Guard.ArgumentNotNull(properties, nameof(properties));
            PropertyElements = properties;
            ReferenceObjectId = referenceObjectId;
        }

        /// <summary>
        /// When the extension finds an object context for this entity, the data context is resolved
        /// with that context and this instance as typed parameters. Otherwise it is resolved with
        /// none.
        /// </summary>
        protected DesignDataContext CreateSafeDataContext()
        {
            _logger.Debug("LayoutProperties: creating safe data context");
            var objectContext = this.GetObjectContextFromEntity();
            try
            {
                return objectContext != null
                    ? this.Scope.Resolve<DesignDataContext>(
                        new TypedParameter(typeof(ObjectContext), objectContext),
                        new TypedParameter(typeof(braraVio.Data.Common.Entity.EntityBase),this))
                    : this.Scope.Resolve<DesignDataContext>();
            }
            catch (ObjectDisposedException)
            {
                return this.Scope.Resolve<DesignDataContext>();
            }
        }

        /// <summary>
        /// Created on first access, so callers such as Add and Remove can use it without a null
        /// check.
        /// </summary>
        public HashSet<IDataProperty> DeletedElements => this._deletedElements ??= new HashSet<IDataProperty>();

        object IDataCollection.Find(Guid objectId)
        {
            return Find(objectId);
        }

        System.Collections.IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        /// <summary>
        /// The child lifetime scope is begun once per instance from ComponentFactory.CurrentScope,
        /// and every later resolve reuses it.
        /// </summary>
        private ILifetimeScope Scope => this._scope ??= ComponentFactory.CurrentScope.BeginLifetimeScope();
    }
}
