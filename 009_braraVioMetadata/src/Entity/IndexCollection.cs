using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Linq.Expressions;
using System.Threading.Tasks;
using Autofac;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Collections;
using braraVio.Data.Common.ComponentModel;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Collections;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Messages;
using braraVio.Metadata.Contracts;

namespace braraVio.Metadata.Entity
{
    public class IndexCollection :
        OwnedCollection<TableDescriptor, IndexDescriptor, DataContext>
        , IIndexDescriptors
    {
        #region Private Fields

        /// Caches the an instance of <see cref="ILog"/>.
        private static readonly ILog _logger = typeof(IndexCollection).Logger();

        #endregion Private Fields

        #region Miscellaneous

        /// <summary>
        /// Gets an instance of <see cref="ILog"/> associated with the
        /// current class.
        /// </summary>
        /// <value>
        /// An instance of <see cref="ILog"/> associated with the
        /// current class.
        /// </value>
        /// <remarks>
        /// A logger represents a named entity in the <see cref="ILoggerRepository"/>.
        /// Loggers may be named using any string, but it is conventional to name
        /// loggers after the system component that they are instrumenting e.g.
        /// <c>log4net.Tool.UserControl.DialogControl</c>.
        /// <para>
        /// Example for how a logger instance could be stored privately inside a class:
        /// <code language="C#">
        /// public class Foo
        /// {
        ///   private static readonly ILog _logger = typeof(Foo).Logger();
        /// }
        /// </code>
        /// </para>
        /// </remarks>
        protected override ILog Logger
        {
            get
            {
                return _logger;
            }
        }
        #endregion Miscellaneous

        #region this[...]

        public IIndexDescriptor this[Guid objectId]
        {
            get
            {
                // Throws for an unknown id, whereas Find returns null in that case.
                if (!Contains(objectId))
                {
                    throw new EntityNotFoundException(objectId);
                }

                return (from p in CurrentElements where p.ObjectId == objectId select p).FirstOrDefault();
            }
        }
        #endregion this[...]
        #region Count

        public override int Count
        {
            get
            {
                using (var context = CreateSafeDataContext<DataContext>())
                {
                    // Stored rows for this table, plus unsaved elements (UniqueId 0), minus the
                    // ones queued for deletion; for example 5 stored + 2 new − 1 deleted = 6.
                    // Every read queries the database.
                    var result = (from p in context.IndexDescriptors
                                  where p.TableObjectId == Owner.ObjectId
                                  select p).Count()
                                 + (from p in CurrentElements
                                    where p.UniqueId == 0
                                    select p).Count()
                                 - DeletedElements.Count;
                    return result;
                }
            }
        }
        #endregion Count
        #region Owner

        public new ITableDescriptor Owner
        {
            get { return base.Owner; }
        }
        #endregion Owner

        /// <summary>
        /// Gets the <see cref="ILifetimeScope"/> associated with our
        /// current instance.
        /// </summary>
        /// <value>
        /// The <see cref="ILifetimeScope"/> that this instance operates in.
        /// </value>
        protected override ILifetimeScope Scope
        {
            get
            {
                return ((IContextBase)MetadataInstance).Scope;
            }
        }
        #region Add

        /// <summary>
        /// Adds an item to the collection.
        /// </summary>
        /// <param name="item">
        /// The object to add to the collection.
        /// </param>
        /// <exception cref="UnauthorizedAccessException">
        /// <para><see cref="EntityCollectionBase{T, T1}.CanCreate"/> is <c>false</c>.</para>
        /// </exception>
        /// <exception cref="NotSupportedException">
        /// <para>The collection is read-only.</para>
        /// </exception>
        /// <exception cref="DuplicateEntryException">
        /// <para>The collection already contains an element with the same
        /// value for the primary key.</para>
        /// </exception>
        /// <exception cref="ArgumentNullException">
        /// <para><paramref name="item"/> is <c>null</c>.</para>
        /// </exception>
        /// <remarks>
        /// If the element being added was recently marked for removal, it will
        /// be resurrected if the context that created it is still valid. Otherwise
        /// it will be added as a new item.
        /// </remarks>
        public void Add(IIndexDescriptor item)
        {
            // Type switch with casting to concrete type for maximum performance
            var toBeAdded = Guard.ArgumentIsOfType<IndexDescriptor>(item);

            // The permission check runs before the duplicate check, so a caller without create
            // rights gets UnauthorizedAccessException even for a duplicate item.
            if (!CanCreate)
            {
                throw new UnauthorizedAccessException(Resources.Error_PermissionCantInsert);
            }

            // Duplicates are detected by ObjectId among loaded elements only; stored rows that
            // were never loaded are not checked.
            if (CurrentElements.Any(p => p.ObjectId == toBeAdded.ObjectId))
            {
                throw new DuplicateEntryException(toBeAdded.ObjectId);
            }

            // If we're re-adding an item that is queued for removal, resurrect it.
            var found = DeletedElements
                .FirstOrDefault(p => p.ObjectId == toBeAdded.ObjectId);

            // Removing the item from the deletion queue cancels the pending delete, so the same
            // object is not both deleted and added.
            if (found != null)
            {
                DeletedElements.Remove(found);
            }

            CurrentElements.Add(toBeAdded);
        }
        #endregion Add

		public override bool Contains(string name)
		{
			Guard.ArgumentNotNull(name, nameof(name));

			// Possibly cheap test => check the current elements first
			if (CurrentElements.Any(p => p.Name.Equals(name, StringComparison.OrdinalIgnoreCase)))
			{
				return true;
			}

            // More expensive test => fetch the element from storage and 
            // check whether we should actually return it.
            IndexDescriptor found = null;

            // The async lookup runs on the thread pool and is waited on synchronously; this keeps
            // a synchronization context on the caller's thread from deadlocking the wait.
            Task.Run(async () =>
            {
                using (var context = CreateSafeDataContext<IOrgDataContext>())
                {
                    var elements = await context.GetIndexDescriptorsForTableAsync(Owner.ObjectId, name);
                    found = elements.FirstOrDefault() as IndexDescriptor;
                }
            }).GetAwaiter().GetResult();

            // Deleted elements are matched by Name with a case-sensitive comparison, unlike the
            // case-insensitive search above.
            if (found == null || DeletedElements.Any(p => p.Name == found.Name))
            {
                return false;
            }

			// A match found in storage is cached in CurrentElements, so later lookups succeed
			// without a database query.
			CurrentElements.Add(found);

			return true;
		}
        #region CopyTo

        /// <summary>
        /// Copies the elements of the <see cref="CollectionBase"/> 
        /// to an <see cref="Array"/>, starting at a specific <see cref="Array"/> index.
        /// </summary>
        /// <param name="array">The one-dimensional Array that is the destination 
        /// of the elements copied from <see cref="CollectionBase"/>.</param>
        /// <param name="arrayIndex">The zero-based index in array at which copying begins.</param>
        /// <exception cref="ArgumentNullException"><paramref name="array"/> is null.</exception>
        /// <exception cref="ArgumentOutOfRangeException"><paramref name="arrayIndex"/> is less than zero.</exception>
        /// <exception cref="ArgumentException">
        /// The number of elements in the source <see cref="ICollection{T}"/> is greater than 
        /// the available space from <paramref name="arrayIndex"/> to the end of the destination <paramref name="array"/>.
        /// </exception>
        public void CopyTo(IIndexDescriptor[] array, int arrayIndex)
        {
            Guard.ArgumentNotNull(array, "array");

            // Each access to Count runs a database query.
            Guard.ArgumentIsInRange(arrayIndex, 0, array.Length + Count);

            if (arrayIndex + Count - DeletedElements.Count - 1 > array.Length)
            {
                throw new IndexOutOfRangeException();
            }

            using (var enumerator = GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    // The loop does not stop at the end of the array; if there are more elements
                    // than slots, the write throws IndexOutOfRangeException.
                    array[arrayIndex++] = enumerator.Current;
                }
            }
        }
        #endregion CopyTo

        public IIndexDescriptor Create(string name)
        {
            var result = base.Create(name);
            // New indexes are bound to this collection's table at creation time.
            result.Table = Owner;
            return result;
        }

        /// Creates an instance of the current <see cref="IDataContext"/>.
        protected override TContext CreateDataContext<TContext>()
        {
            return Scope.Resolve<TContext>(new TypedParameter(typeof(string), ((IContextReference)MetadataInstance).ConnectionString));
        }
        #region Find
        /// <inheritdoc/>
        public override IndexDescriptor Find(Guid objectId)
        {
            // Loaded elements are checked first, so pending in-memory changes take precedence over
            // the stored row.
            var result = CurrentElements.FirstOrDefault(p => p.ObjectId == objectId);
            if (result != null)
            {
                return result;
            }

            using (var context = CreateSafeDataContext<DataContext>())
            {
                // This lookup is restricted to this collection's table, so an index that belongs
                // to another table is not returned or cached here.
                result = context.IndexDescriptors.FirstOrDefault(p => p.ObjectId == objectId && p.TableObjectId == Owner.ObjectId);
                if (result != null)
                {
                    // The stored row is cached so that later lookups return the same instance.
                    CurrentElements.Add(result);
                }

                return result;
            }
        }

        /// <summary>
        /// Gets the item with the specified key.
        /// </summary>
        /// <param name="objectId">The globally unique identifier of the item to find.</param>
        /// <returns>The first element with the provided <paramref name="objectId"/> encountered; 
        /// a null reference (<c>Nothing</c> in VisualBasic) if none is found.</returns>
        IIndexDescriptor IDataCollection<IIndexDescriptor>.Find(Guid objectId)
        {
            return Find(objectId);
        }
        #endregion Find

        #region GetEnumerator

        /// <summary>
        /// Gets an <see cref="IEnumerator{T}"/> to iterate over this instance.
        /// </summary>
        /// <returns>
        /// A <see cref="IEnumerator{T}"/> that can be used to iterate this instance.
        /// </returns>
        public IEnumerator<IIndexDescriptor> GetEnumerator()
        {
            using (var context = CreateSafeDataContext<DataContext>())
            {
                // All stored index rows are loaded into memory before filtering by table; new
                // elements are merged and deleted ones removed by ObjectId. Loaded elements that
                // were modified but already stored are taken from the in-memory instance, not the
                // database copy.
                return (from p in context.IndexDescriptors.ToList()
                    where p.TableObjectId == Owner.ObjectId
                    select CurrentElements.FirstOrDefault(c => c.ObjectId == p.ObjectId) ?? p)
                    .Union<IndexDescriptor>(from p in CurrentElements
                        where p.UniqueId == 0
                        select p,
                            new ObjectIdEqualityComparer())
                    .Except<IndexDescriptor>(DeletedElements,
                        new ObjectIdEqualityComparer())
                    .GetEnumerator();
            }
        }

        #endregion GetEnumerator

        #region Refresh

        /// <summary>
        /// Refreshes the collection from the underlying storage.
        /// </summary>
        /// <param name="enforceRefresh">When <c>True</c>, allows the refresh despite pending changes.</param>
        /// <exception cref="UnauthorizedAccessException">
        /// <para><see cref="EntityCollectionBase{T, T1}.CanRead"/> is <c>false</c>.</para>
        /// </exception>
        /// <exception cref="PendingChangesException">
        /// <para>If <paramref name="enforceRefresh"/> is <c>False</c> and there are pending changes.</para>
        /// </exception>
        /// <exception cref="ReadOnlyException">
        /// <para><see cref="EntityCollectionBase{T, T1}.IsReadOnly"/> is <c>true</c>.</para>
        /// </exception>
        public override void Refresh(bool enforceRefresh = false)
        {
            if (!CanRead)
            {
                throw new UnauthorizedAccessException(Resources.Error_PermissionCantRead);
            }

            // Unless the refresh is forced, a pending change makes it throw rather than silently
            // discard the change.
            if (!enforceRefresh && HasPendingChanges)
            {
                throw new PendingChangesException(GetType());
            }

            if (IsReadOnly)
            {
                throw new ReadOnlyException();
            }

            try
            {
                // The collection is read-only while it reloads, and the finally block makes it
                // writable again even when the load fails.
                SetReadOnly(this, true);
                CurrentElements.Clear();
                // Forgetting the deletion queue means pending removals are dropped.
                DeletedElements.Clear();

                using (var context = CreateSafeDataContext<DataContext>())
                {
                    // Elements are reloaded in Position order.
                    CurrentElements.AddRange(
                        from p in context.IndexDescriptors
                        where p.TableObjectId == Owner.ObjectId
                        orderby p.Position
                        select p);
                }
            }
            finally
            {
                SetReadOnly(this, false);
            }
        }
        #endregion Refresh

        #region Remove

        /// <summary>
        /// Removes the specified element from the collection.
        /// </summary>
        /// <param name="item">The element to remove from the collection.</param>
        /// <exception cref="UnauthorizedAccessException">
        /// <para><see cref="EntityReadOnlyCollectionBase{T, T1}.CanDelete"/> is <c>false</c>.</para>
        /// </exception>
        /// <exception cref="NotSupportedException">
        /// <para>The collection is read-only.</para>
        /// </exception>
        /// <exception cref="ArgumentNullException">
        /// <para><paramref name="item"/> is <c>null</c>.</para>
        /// </exception>
        /// <exception cref="EntityNotFoundException" >
        /// <para><paramref name="item"/> is not <c>null</c> and not found in the collection.</para>
        /// </exception>
        /// <exception cref="EntityOwnershipException" >
        /// <para><paramref name="item"/> is being deleted and the current session is in online mode.</para>
        /// </exception>
        /// <remarks>
        /// If the item hasn't been accessed through the collection, it will first
        /// be fetched from storage before being classified as existing.
        /// </remarks>
        public bool Remove(IIndexDescriptor item)
        {
            Guard.ArgumentNotNull(item, nameof(item));
            return Remove(item.ObjectId);
        }
        #endregion Remove
        #region Constructors

        public IndexCollection(TableDescriptor owner)
            : base(owner)
        {
            // The metadata instance is taken from the owner so that data contexts and scopes
            // resolve against the same connection.
            MetadataInstance = owner.MetadataInstance;
        }

        public IndexCollection(TableDescriptor owner, ICollection<IndexDescriptor> collection)
            : this(owner)
        {
            SourceCollection = collection;
            // The source elements are added as current elements without checking for duplicates.
            CurrentElements.AddRange(collection);
        }
        #endregion Constructors

        public IEnumerable<IndexDescriptor> SourceCollection { get; set; }
        #region Contains

        /// <summary>
        /// Determines whether an element is in the collection.
        /// </summary>
        /// <param name="item">The object to locate in the collection</param>
        /// <returns>
        /// True if the object is found in the collection
        /// </returns>
        /// <remarks>
        /// Only the current and deleted elements will be taken into account.
        /// </remarks>
		public bool Contains(IIndexDescriptor item)
        {
            // A null item returns false rather than throwing, and an item queued for deletion
            // counts as absent.
            return item != null
                   && CurrentElements.Any(p => p.ObjectId == item.ObjectId)
                   && !DeletedElements.Any(p => p.ObjectId == item.ObjectId);
        }
        #endregion Contains
    }
}
