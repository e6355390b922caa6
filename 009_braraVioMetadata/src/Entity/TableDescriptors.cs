#region

using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Entity;
using System.Linq;
using Autofac;
using braraVio.Common.Cache;
using braraVio.Common.Data;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common;
using braraVio.Data.Common.Collections;
using braraVio.Data.Common.ComponentModel;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Shared;
using braraVio.Security.Contracts;

#endregion

namespace braraVio.Metadata.Entity
{
    /// <summary>
    /// Tracks table descriptors as stored rows plus local changes. CurrentElements holds loaded and
    /// newly added items, and DeletedElements holds stored items pending deletion.
    /// </summary>
    public class TableDescriptors : EntityCollectionBase<TableDescriptor, DataContext>, ITableDescriptors
    {
        #region Private Members

        private static readonly log4net.ILog _logger = typeof( TableDescriptors ).Logger();

        #endregion
        #region Public Properties

        /// <summary>
        /// Gets the <see cref="ITableDescriptor" /> with the specified identifier.
        /// </summary>
        /// <value>The <see cref="ITableDescriptor" />.</value>
        /// <param name="objectId">The object identifier.</param>
        /// <exception cref="EntityNotFoundException">
        /// The exception that is thrown when a query returns zero results and can't continue.
        /// </exception>
        public ITableDescriptor this[Guid objectId]
        {
            get
            {
                if( !Contains( objectId ) )
                {
                    throw new EntityNotFoundException( objectId );
                }

                // Contains has already pulled the item into CurrentElements if it was only in the
                // store.
                return CurrentElements.FirstOrDefault( p => p.ObjectId == objectId );
            }
        }

        /// <summary>
        /// Gets the <see cref="ITableDescriptor" /> with the specified name.
        /// </summary>
        /// <value>The <see cref="ITableDescriptor" />.</value>
        /// <param name="name">The name.</param>
        /// <exception cref="EntityNotFoundException">
        /// The exception that is thrown when a query returns zero results and can't continue.
        /// </exception>
        public ITableDescriptor this[string name]
        {
            get
            {
                if( !Contains( name ) )
                {
                    throw new EntityNotFoundException( name );
                }

                // Contains has already pulled the item into CurrentElements if it was only in the
                // store.
                return CurrentElements.FirstOrDefault( p => p.Name == name );
            }
        }

        /// <summary>
        /// Gets the number of elements contained in the <see cref="T:System.Collections.Generic.ICollection`1" />.
        /// </summary>
        /// <value>The count.</value>
        public override int Count
        {
            get
            {
                using( DataContext context = CreateDataContext<DataContext>() )
                {
                    // Count adds persisted rows to unsaved items (UniqueId 0) and subtracts
                    // pending deletions. For example, 10 stored rows, 2 new items and 1 pending
                    // deletion give 11.
                    return context.TableDescriptors.Count() + CurrentElements.Count( p => p.UniqueId == 0 ) - DeletedElements.Count;
                }
            }
        }

        #endregion

        #region Protected Properties

        protected override log4net.ILog Logger
        {
            get
            {
                return _logger;
            }
        }

        // ReSharper disable once InheritdocConsiderUsage
        /// <summary>
        /// Gets the scope.
        /// </summary>
        /// <value>The scope.</value>
        protected override Autofac.ILifetimeScope Scope
        {
            get
            {
                return MetadataInstance.Scope;
            }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Adds an item to the <see cref="T:System.Collections.Generic.ICollection`1" />.
        /// </summary>
        /// <param name="tableDescriptor">The tableDescriptor.</param>
        public void Add( ITableDescriptor tableDescriptor )
        {
            // Only the concrete TableDescriptor type is stored, so other ITableDescriptor
            // implementations are rejected here.
            var local = Guard.ArgumentIsOfType<TableDescriptor>( tableDescriptor );

            if( IsReadOnly )
            {
                throw new InvalidOperationException( Data.Messages.Resources.Error_CollectionCurrentlyReadOnly );
            }

            if( !CanUpdate )
            {
                throw new UnauthorizedAccessException( Data.Messages.Resources.Error_PermissionCantUpdate );
            }

            // The duplicate check is by ObjectId and may query the store, loading a matching
            // stored row into CurrentElements.
            if (Contains(local))
            {
                throw new DuplicateEntryException(local.ObjectId);
            }

            var deleted = DeletedElements.FirstOrDefault( p => p.ObjectId == local.ObjectId );
            if( deleted != null )
            {
                DeletedElements.Remove( deleted );
            }

            // Added items keep UniqueId 0 until saved, which is how Count and the enumerator tell
            // them apart from stored rows.
            CurrentElements.Add( local );
        }

        /// <summary>
        /// Determines whether the <see cref="T:System.Collections.Generic.ICollection`1" /> contains a specific value.
        /// </summary>
        /// <param name="objectId">The objectId.</param>
        public override bool Contains( Guid objectId )
        {
            if( CurrentElements.Any( p => p.ObjectId == objectId ) )
            {
                return true;
            }

            if( DeletedElements.Any( p => p.ObjectId == objectId ) )
            {
                return false;
            }

            using( DataContext context = CreateDataContext<DataContext>() )
            {
                // Fields and indexes are loaded eagerly so they are available after the context is
                // disposed.
                var tableDescriptorFromDb = context.TableDescriptors.Where( p => p.ObjectId == objectId ).Include( i => i.FieldsCollection ).Include( i => i.IndexCollection ).FirstOrDefault();

                if( tableDescriptorFromDb == null )
                {
                    return false;
                }

                // The descriptor and its child fields and indexes are tied to this collection's
                // metadata context before they are cached locally.
                tableDescriptorFromDb.MetadataInstance = MetadataInstance;
                foreach( var ff in tableDescriptorFromDb.FieldsCollection )
                {
                    ff.MetadataInstance = MetadataInstance;
                }

                foreach( var ii in tableDescriptorFromDb.IndexCollection )
                {
                    ii.MetadataInstance = MetadataInstance;
                }


                // A hit from the store is cached in CurrentElements. The indexers, Find and Remove
                // rely on this so they can read the item from CurrentElements afterwards.
                CurrentElements.Add( tableDescriptorFromDb );

                return true;
            }
        }

        /// <summary>
        /// Determines whether the <see cref="T:System.Collections.Generic.ICollection`1" /> contains a specific value.
        /// </summary>
        /// <param name="name">The name.</param>
        public override bool Contains( string name )
        {
            if( CurrentElements.Any( p => p.Name == name ) )
            {
                return true;
            }

            using( DataContext context = CreateDataContext<DataContext>() )
            {
                var tableDescriptorFromDb = context.TableDescriptors.Where( p => p.Name == name ).Include( i => i.FieldsCollection ).Include( i => i.IndexCollection ).FirstOrDefault();

                if( tableDescriptorFromDb == null || DeletedElements.Any( p => p.ObjectId == tableDescriptorFromDb.ObjectId ) )
                {
                    return false;
                }

                tableDescriptorFromDb.MetadataInstance = MetadataInstance;
                CurrentElements.Add( tableDescriptorFromDb );

                return true;
            }
        }

        /// <summary>
        /// Determines whether the <see cref="T:System.Collections.Generic.ICollection`1" /> contains a specific value.
        /// </summary>
        /// <param name="tableDescriptor">The tableDescriptor.</param>
        public bool Contains( ITableDescriptor tableDescriptor )
        {
            tableDescriptor = Guard.ArgumentNotNull( tableDescriptor, "tableDescriptor" );

            return Contains( tableDescriptor.ObjectId );
        }

        /// <summary>
        /// Copies to.
        /// </summary>
        /// <param name="array">The array.</param>
        /// <param name="arrayIndex">Index of the array.</param>
        public void CopyTo( ITableDescriptor[] array, int arrayIndex )
        {
            Guard.ArgumentNotNull( array, "array" );
            Guard.ArgumentIsInRange( arrayIndex, 0, array.Length + Count, null );

            if( arrayIndex + Count - DeletedElements.Count - 1 > array.Length )
            {
                throw new IndexOutOfRangeException();
            }

            using( var enumerator = GetEnumerator() )
            {
                while( enumerator.MoveNext() )
                {
                    array[arrayIndex++] = enumerator.Current;
                }
            }
        }

        /// <summary>
        /// Creates a non-persistent TableDescriptor
        /// </summary>
        /// <param name="name">The name of the TableDescriptor</param>
        /// <returns></returns>
        public ITableDescriptor Create( string name )
        {
            // The descriptor is resolved through Autofac with this metadata context. It is not
            // added to the collection; callers must call Add.
            var tableDescriptor = Scope.Resolve<ITableDescriptor>( new TypedParameter( typeof( IMetadataContext ), MetadataInstance ) );

            tableDescriptor.Name = name;

            return tableDescriptor;
        }

        // ReSharper disable once InheritdocConsiderUsage
        /// <summary>
        /// Creates the data context.
        /// </summary>
        /// <typeparam name="TContext">The type of the context.</typeparam>
        /// <returns>TContext.</returns>
        protected override TContext CreateDataContext<TContext>()
        {
            // Each call resolves a fresh context bound to the metadata connection string, and the
            // caller owns and disposes it.
            return Scope.Resolve<TContext>( new TypedParameter( typeof( string ), MetadataInstance.ConnectionString ) );
        }

        /// <summary>
        /// Finds the specified TableDescriptor, returns null if not found.
        /// </summary>
        /// <param name="objectId">The object id.</param>
        public virtual ITableDescriptor Find( Guid objectId )
        {
            // Contains loads the item into CurrentElements first, so the lookup succeeds whenever
            // it returns true.
            return Contains( objectId ) ? CurrentElements.FirstOrDefault( p => p.ObjectId == objectId ) : null;
        }

        // ReSharper disable once InheritdocConsiderUsage
        /// <summary>
        /// Returns an enumerator that iterates through the collection.
        /// </summary>
        /// <returns>A <see cref="T:System.Collections.Generic.IEnumerator`1" /> that can be used to iterate through the collection.</returns>
        public IEnumerator<ITableDescriptor> GetEnumerator()
        {
            using( DataContext context = CreateDataContext<DataContext>() )
            {
                // The stored rows are materialized with ToList while the context is still open,
                // because the enumerator is used after the context is disposed.
                return context.TableDescriptors.Include(i => i.FieldsCollection).Include( i => i.IndexCollection ).ToList().Union( CurrentElements.OfType<TableDescriptor>().Where( p => p.UniqueId == 0 ), new ObjectIdEqualityComparer<TableDescriptor>() ).Except( DeletedElements.OfType<TableDescriptor>(), new ObjectIdEqualityComparer<TableDescriptor>() ).GetEnumerator();
            }
        }

        /// <summary>
        /// Refreshes the contents of this Read-Only collection from the source
        /// </summary>
        /// <param name="enforceRefresh">
        /// Indicates that the contents of the collection should be refreshed regardless of the pending change
        /// state of the collection.
        /// </param>
        public override void Refresh( bool enforceRefresh = false )
        {
            if( !CanRead )
            {
                throw new UnauthorizedAccessException( Data.Messages.Resources.Error_PermissionCantRead );
            }

            // Reloading discards pending additions and deletions. It is only allowed when there
            // are none, or when enforceRefresh asks for it explicitly.
            if( !enforceRefresh && HasPendingChanges )
            {
                throw new PendingChangesException( GetType() );
            }

            if( IsReadOnly )
            {
                throw new ReadOnlyException();
            }

            try
            {
                // The collection is read-only during the reload so Add and Remove throw in the
                // meantime. The finally block restores write access even if the query fails.
                SetReadOnly( true );
                CurrentElements.Clear();
                DeletedElements.Clear();

                using( DataContext context = CreateDataContext<DataContext>() )
                {
                    var dbQuery = context.TableDescriptors.Include( i => i.FieldsCollection ).Include( i => i.IndexCollection );

                    // AddRange runs inside the using block so the query executes while the context
                    // is open.
                    CurrentElements.AddRange( dbQuery );

                    foreach( TableDescriptor item in CurrentElements )
                    {
                        item.MetadataInstance = MetadataInstance;
                    }
                }
            }
            finally
            {
                SetReadOnly( false );
            }
        }

        /// <summary>
        /// Removes the specified objectId.
        /// </summary>
        /// <param name="objectId">The objectId.</param>
        public override bool Remove( Guid objectId )
        {
            if( IsReadOnly )
            {
                throw new InvalidOperationException( Data.Messages.Resources.Error_CollectionCurrentlyReadOnly );
            }

            if( !CanDelete )
            {
                throw new UnauthorizedAccessException( Data.Messages.Resources.Error_PermissionCantDelete );
            }

            // Contains ensures item is in the CurrentElements collection.
            if (!Contains(objectId))
            {
                return true;
            }

            try
            {
                // Contains has just ensured the item is in CurrentElements, so a null here means
                // the collection changed unexpectedly.
                var item = CurrentElements.FirstOrDefault( p => p.ObjectId == objectId );

                if( item == null )
                {
                    throw new UnexpectedErrorException( Data.Messages.Resources.Message_FoundButNull );
                }

                // Remove from the collection
                var result = CurrentElements.Remove( item );

                // Only add to the collection for deletions if the entity is "persistent" You don't need to delete it if you never saved it.
                if( item.UniqueId != 0 )
                {
                    DeletedElements.Add( item );
                }

                return result;
            }
            finally
            {
                SetReadOnly(false);
            }
        }

        /// <summary>
        /// Removes the specified name.
        /// </summary>
        /// <param name="name">The name.</param>
        /// <exception cref="InvalidOperationException"></exception>
        /// <exception cref="UnauthorizedAccessException"></exception>
        public override bool Remove( string name )
        {
            if( IsReadOnly )
            {
                throw new InvalidOperationException( Data.Messages.Resources.Error_CollectionCurrentlyReadOnly );
            }

            if( !CanDelete )
            {
                throw new UnauthorizedAccessException( Data.Messages.Resources.Error_PermissionCantDelete );
            }

            // Contains ensures item is in the CurrentElements collection.
            if (!Contains(name))
            {
                return true;
            }

            try
            {
                // Contains has just ensured the item is in CurrentElements, so a null here means
                // the collection changed unexpectedly.
                var item = CurrentElements.FirstOrDefault( p => p.Name == name );

                if( item == null )
                {
                    throw new UnexpectedErrorException( Data.Messages.Resources.Message_FoundButNull );
                }

                // Remove from the collection
                var result = CurrentElements.Remove( item );

                // Only add to the collection for deletions if the entity is "persistent" You don't need to delete it if you never saved it.
                if( item.UniqueId != 0 )
                {
                    DeletedElements.Add( item );
                }

                return result;
            }
            finally
            {
                SetReadOnly(false);
            }
        }

        /// <summary>
        /// Removes the specified TableDescriptor.
        /// </summary>
        /// <param name="item">The item.</param>
        public bool Remove( ITableDescriptor item )
        {
            item = Guard.ArgumentNotNull( item, "item" );

            return Remove( item.ObjectId );
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Registers the table descriptor cache with the specified local cache.
        /// </summary>
        /// <param name="localCache">The local cache.</param>
        private void RegisterTableDecriptorsWithCache( IBraraVioCache localCache )
        {
            var cacheDescriptor = Scope.Resolve<ICacheDescriptor>( new TypedParameter( typeof( Type ), typeof( ITableDescriptor ) ) );

            cacheDescriptor.Creator = key =>
            {
                // The key may arrive as a string or a Guid. Any other type leaves Guid.Empty and
                // is rejected below.
                var guid = Guid.Empty;

                if( key is string )
                {
                    // Guid.Parse throws FormatException for a string that is not a valid Guid.
                    guid = Guid.Parse( key.ToString() );
                }
                else if( key is Guid )
                {
                    guid = (Guid)key;
                }

                if( guid == Guid.Empty )
                {
                    throw new ArgumentException( "An empty Guid is NOT a valid key" );
                }

                using( DataContext context = CreateDataContext<DataContext>() )
                {
                    // Fields and indexes are included because the cached instance outlives this
                    // context.
                    var tableDescriptor = context.TableDescriptors.Where( p => p.ObjectId == guid ).Include( i => i.FieldsCollection ).Include( i => i.IndexCollection ).FirstOrDefault();

                    if( tableDescriptor == null )
                    {
                        // A missing descriptor yields null and nothing is put in the cache.
                        return null;
                    }

                    // The loaded descriptor is stored under its Guid so later lookups hit the
                    // cache instead of the store.
                    localCache.Put<TableDescriptor>( tableDescriptor, guid );

                    return tableDescriptor;
                }
            };

            // CacheExpiration is read as seconds, so a value of 300 keeps entries for five
            // minutes.
            cacheDescriptor.Lifetime = TimeSpan.FromSeconds( MetadataInstance.CacheExpiration );
            // The prefix keeps these entries apart from other caches sharing the store. For
            // example, a Guid key becomes "TDesc_" followed by its string form.
            cacheDescriptor.KeyFormatter = key => string.Format( "TDesc_{0}", key );

            localCache.RegisterCache<IEnumerable<IAccessVector>>( cacheDescriptor );
        }

        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="TableDescriptors"/> class.
        /// </summary>
        public TableDescriptors()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableDescriptors"/> class.
        /// </summary>
        internal TableDescriptors( IMetadataContext context )
        {
            // The metadata context must be set before use, because Scope, connection strings and
            // cache expiration all come from it.
            MetadataInstance = context;
        }

        #endregion

    }    


}
