namespace braraVio.Metadata.Entity
{
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.Data;
	using System.Data.Entity;
	using System.Linq;
	using Autofac;
	using Data.Common.ComponentModel;
	using Data.Common.Entity;
	using Data.Contracts.Diagnostics;
	using log4net;
	using Metadata.Entity;
	using braraVio.Common.ComponentModel;
	using braraVio.Common.Diagnostics;
	using braraVio.Data.Common.Collections;
	using braraVio.Data.Contracts;
	using braraVio.Metadata.Contracts;
	using Data.Contracts.Collections;
	using Messages = braraVio.Data.Messages.Resources;


	/// <summary>
	/// Represents a collection of <see cref="UserMark"/> objects
	/// </summary>
	public class UserMarks : EntityCollectionBase<UserMark, DataContext>, IUserMarks
	{
		private static readonly ILog _logger = braraVio.Common.Diagnostics.LoggerExtensions.Logger(typeof(UserMarks));

		/// <summary>
		/// Returns the <see cref="UserMark"/> object at the specified index in the list.
		/// </summary>
		/// <param name="objectId">in `ObjectId` property of <see cref="UserMark"/> of the entity to locate in the collection.</param>
		/// <returns>
		/// <see cref="IUserMark"/>.
		/// </returns>
		public IUserMark this[Guid objectId]
		{
			get {
				if(!Contains(objectId)) {
					throw new EntityNotFoundException(objectId);
				}
				// Contains has already pulled the mark into CurrentElements when it was only in
				// the database, so this search finds it.
				return CurrentElements.FirstOrDefault(p => p.ObjectId == objectId );
			}
		}


		/// <summary>
		/// Returns the <see cref="UserMark"/> object at the specified index in the list.
		/// </summary>
		/// <param name="name">The `Name` property of the entity to locate in the collection.</param>
		/// <returns>
		/// <see cref="IUserMark"/>.
		/// </returns>
		public IUserMark this[string name]
		{
			get {
				if(!Contains(name)) {
					throw new EntityNotFoundException(name);
				}
				// Contains has already loaded any stored match by name into CurrentElements.
				return CurrentElements.FirstOrDefault(p => p.Name == name );
			}
		}


		/// <summary>
		/// Gets a value indicating the number of <see cref="UserMark"/> elements in the collection.
		/// </summary>
		/// <value>
		/// The count.
		/// </value>
		public override int Count
		{
			get {
				using(DataContext context = CreateSafeDataContext<DataContext>()) {
					// The database count for this table, plus unsaved marks (UniqueId 0) held in
					// memory, minus marks removed but not yet saved. Example: 5 stored, 2 new, 1
					// removed gives 6.
					return context.UserMarks.Count(p => p.TableObjectId == TableObjectId ) 
						   + CurrentElements.Count(p => p.UniqueId == 0) 
						   - DeletedElements.Count;
				}
			}
		}
		
		/// <summary>
		/// Gets a <see cref="T:log4net.ILog"/>  object to be used by logging.
		/// </summary>
		protected override ILog Logger
		{
			get {
				return _logger;
			}
		}

		/// <summary>
		/// Gets the <see cref="T:Autofac.ILifetimeScope"/> that is used to resolve the data contexts.
		/// </summary>
		protected override ILifetimeScope Scope
		{
			get {
				return MetadataInstance.Scope;
			}
		}
		
		/// <summary>
		/// Gets the table descriptor.
		/// </summary>
		/// <value>
		/// The table object id.
		/// </value>
		public ITableDescriptor Table
		{
			get {
				return this.TableEntry;
			}

			private set {
				// Only the concrete TableDescriptor is accepted, because TableEntry is typed to
				// it.
				this.TableEntry = Guard.ArgumentIsOfType<TableDescriptor>(value); 
			}
		}
		
		/// <summary>
		/// Gets or sets the table.
		/// </summary>
		/// <value>
		/// The <see cref="TableDescriptor">TableDescriptor</see>.
		/// </value>
		public TableDescriptor TableEntry
		{
			get {
				// The table descriptor is loaded once on first access and cached. When it is not
				// found, null is cached, so the next access queries the database again.
				if(this._tableEntry != null) {
					return _tableEntry; 
				}
				using(DataContext context = CreateDataContext<DataContext>()) {
					_tableEntry = context.TableDescriptors.FirstOrDefault(p=>p.ObjectId==this.TableObjectId);
				}
				return this._tableEntry;
			}

			set {
				this._tableEntry = value; 
				// TableObjectId is kept in step with the descriptor, and a null descriptor sets it
				// to Guid.Empty.
				this.TableObjectId = value != null ? value.ObjectId : Guid.Empty;
			}
		}


		/// <summary>
		/// Gets or sets the table object id.
		/// </summary>
		/// <value>
		/// The table object id.
		/// </value>
		public Guid TableObjectId { get; set; }


		private TableDescriptor _tableEntry;

		
		/// <summary>
		/// Adds the specified usermark.
		/// </summary>
		/// <param name="usermark">The usermark.</param>
		/// <exception cref="T:System.InvalidOperationException">Trying to modify a read only collection.</exception>
		/// <exception cref="T:System.UnauthorizedAccessException">"You cannot update this collection in the current context, due permissions."</exception>
		public void Add(IUserMark usermark)
		{
			var metadataEntry = Guard.ArgumentIsOfType<UserMark>(usermark); 

			if(IsReadOnly) {           
				throw new InvalidOperationException(Messages.Error_CollectionCurrentlyReadOnly);
			}
			if(!this.CanUpdate) {
				throw new UnauthorizedAccessException(Messages.Error_PermissionCantUpdate);
			}
			
			// The duplicate check can query the database, so a mark that is stored but not yet
			// loaded is also rejected.
			if(Contains(metadataEntry)) {
				throw new DuplicateEntryException(usermark.ObjectId);
			}

			// The new mark stays in memory only; Count and the enumerator include it while its
			// UniqueId is 0.
			this.CurrentElements.Add(metadataEntry);
		}
		
		#region IUserMarks implementation
		
		public override bool Contains(Guid objectId)
		{
			if(CurrentElements.Any(p => p.ObjectId==objectId)) {
				return true;
			}

			using(DataContext context = CreateDataContext<DataContext>()) {
				// On a miss in memory, the mark is looked up by ObjectId alone, not limited to
				// this table, and is cached with its Entries loaded, so later lookups are served
				// from CurrentElements.
				UserMark entry = context.UserMarks.Where(p => p.ObjectId == objectId)
				                                   .Include(i=>i.Entries)
				                                   .FirstOrDefault();
				
				if(entry==null) {
					return false;
				}
				
				CurrentElements.Add(entry);	
				
				return true;
			}
		}

		public override bool Contains(string name)
		{
			if(CurrentElements.Any(p => p.Name == name)) {
				return true;
			}
			
			using(DataContext context = CreateDataContext<DataContext>()) {
				// Lookup by name on a miss is limited to this table, and the first match
				// in the database is cached.
				UserMark metadataEntry = context.UserMarks.Where(p => p.Name == name && p.TableObjectId == TableObjectId)
				                                                .Include(i=>i.Entries)
				                                                .FirstOrDefault();
				
				if(metadataEntry == null) {
					return false;
				}
				
				CurrentElements.Add(metadataEntry);	
				
				return true;
			}
		}

		public bool Contains(IUserMark item)
		{
		    item = Guard.ArgumentNotNull(item, nameof(item)); 

			return this.Contains(item.ObjectId);
		}

		/// <summary>
		/// Copies to.
		/// </summary>
		/// <param name="array">The array.</param>
		/// <param name="arrayIndex">Index of the array.</param>
		public void CopyTo(IUserMark[] array, int arrayIndex)
		{
			var argArray = Guard.ArgumentNotNull(array, nameof(array));
			arrayIndex = Guard.ArgumentIsInRange(arrayIndex, 0, argArray.Length + Count);

			// Stored marks already loaded into CurrentElements are counted here again, so the
			// enumerator may still write fewer items than this check allows for.
			if(arrayIndex + Count - DeletedElements.Count - 1 > array.Length) {
				throw new IndexOutOfRangeException();
			}
			using(IEnumerator<IUserMark> enumerator = GetEnumerator()) {
				while(enumerator.MoveNext()) {
					argArray[arrayIndex++] = enumerator.Current;
				}					
			}
		}





		/// <summary>
		/// Creates a new metadata entry.
		/// </summary>
		/// <param name="name">The name.</param>
		/// <returns></returns>
		/// <exception cref="T:System.InvalidOperationException">Trying to modify a read only collection.</exception>
		/// <exception cref="T:System.UnauthorizedAccessException">You cannot update this collection in the current context, due permissions.</exception>
		public IUserMark Create(string name)
		{
			if(IsReadOnly) {
				throw new InvalidOperationException(Messages.Error_CollectionCurrentlyReadOnly);
			}
			if(!CanUpdate) {
				throw new UnauthorizedAccessException(Messages.Error_PermissionCantUpdate);
			}

			// An existing in-memory mark with the same name is returned instead of a second one
			// being created. Only loaded marks are checked, not the database.
			var metadataEntry = CurrentElements.FirstOrDefault(p => p.Name == name);
			
			if(metadataEntry != null) {
				return metadataEntry;
			}

			// The container builds the mark from the name and this table's ObjectId, passed as
			// typed parameters, so the string and Guid constructor arguments must stay
			// unambiguous.
			metadataEntry = (UserMark)Scope.Resolve<IUserMark>(new TypedParameter(typeof(string), name),
			                                         new TypedParameter(typeof(Guid), this.TableObjectId)); 
			
			// The collection stores concrete UserMark instances, so a resolved type of any other
			// kind is rejected here.
			CurrentElements.Add(Guard.ArgumentIsOfType<UserMark>(metadataEntry));
						
			return metadataEntry;
		}

		#endregion
		
		#region ILoggable implementation


				protected override TContext CreateDataContext<TContext>()
				{
					// Each context is resolved with the connection string of the owning metadata
					// instance, so MetadataInstance must be set before any database access.
					return Scope.Resolve<TContext>(new TypedParameter(typeof(string), this.MetadataInstance.ConnectionString));
				}


		#endregion

		#region IMarkableEntityCollection implementation

		/// <summary>
		/// Find the specified objectId.
		/// </summary>
		/// <param name="objectId">The object id.</param>
		/// <returns></returns>
		public IUserMark Find(Guid objectId)
		{
			if(!Contains(objectId)) {
				return null;
			}
			
			return CurrentElements.FirstOrDefault(p => p.ObjectId == objectId );
		}

		/// <summary>
		/// Returns an enumerator that iterates through the collection.
		/// </summary>
		/// <returns>
		/// A <see cref="T:System.Collections.Generic.IEnumerator`1"/> that can be used to iterate through the collection.
		/// </returns>
		public new IEnumerator<IUserMark> GetEnumerator()
		{
			using(DataContext context = this.CreateDataContext<DataContext>()) {
				// Stored marks for this table are merged with unsaved ones and then removed ones
				// are subtracted, all compared by ObjectId. The list is built before the context
				// is disposed, so the enumerator does not depend on it.
				return context.UserMarks.Where(p => p.TableObjectId == TableObjectId )
				              .Include(i=>i.Entries)
				              .ToList()
				              .Union<UserMark>(CurrentElements.OfType<UserMark>().Where(p => p.UniqueId == 0),new ObjectIdEqualityComparer())
				              .Except<UserMark>(DeletedElements.OfType<UserMark>(),new ObjectIdEqualityComparer()).GetEnumerator();
			}
		}
		#endregion

		/// <summary>
		/// Refreshes this instance.
		/// </summary>
		/// <param name="enforceRefresh">Set to <see langword="true" /> if you want to force a reload from the data provider.</param>
		/// <exception cref="T:System.UnauthorizedAccessException">You cannot read this entity in the current context, due permission.</exception>
		public override void Refresh(bool enforceRefresh = false)
		{
			if(!CanRead) {
				throw new UnauthorizedAccessException(Messages.Error_PermissionCantRead);
			}
			if(IsReadOnly) {
				throw new ReadOnlyException();
			}

			// Unsaved additions in memory are dropped by the reload. Only marks for this table are
			// loaded again, without their Entries.
			CurrentElements.Clear();

			using(var context = CreateSafeDataContext<DataContext>())
			{
				CurrentElements.AddRange(context.UserMarks.Where(p => p.TableObjectId == TableObjectId ));
			}
		}
		
		

		#region remove



		/// <summary>
		/// Removes the specified name.
		/// </summary>
		/// <param name="objectId">The object id.</param>
		/// <returns></returns>
		/// <exception cref="T:System.InvalidOperationException">You cannot update the currently readonly collection.</exception>
		/// <exception cref="T:System.UnauthorizedAccessException">You cannot delete this element from the collection in the current context, due permissions.</exception>
		/// <exception cref="unexpectederrorexception:System.ApplicationException">Not expected an unexpected error occurred. For further information, see Logging.</exception>
		/// <exception cref="entitynotfoundexception:System.Collections.Generic.KeyNotFoundException">No metadataentry was found for :name'.</exception>
		public override bool Remove(Guid objectId)
		{
			if(IsReadOnly) {
				throw new InvalidOperationException(Messages.Error_CollectionCurrentlyReadOnly);
			}
			if(!CanDelete) {
				throw new UnauthorizedAccessException(Messages.Error_PermissionCantDelete);
			}	
			// Removing a mark that cannot be found counts as success and returns true.
			if(!Contains(objectId)) {
				return true;
			}

			
			try {
				var metadataEntry = this.CurrentElements.FirstOrDefault(p => p.ObjectId == objectId);
				
				if(metadataEntry==null) {
					throw new UnexpectedErrorException(Messages.Message_FoundButNull);
				}

				// A mark that was never saved (UniqueId 0) is simply forgotten. A stored mark is
				// recorded in DeletedElements so it is subtracted from Count and enumeration until
				// it is saved.
				bool result = this.CurrentElements.Remove(metadataEntry); 
				
				if(metadataEntry.UniqueId != 0) {
					DeletedElements.Add(metadataEntry);
				} 
				
				return result;
			}
			finally {
				// This runs on every exit from the try block, including the found-but-null error.
				SetReadOnly(this, false);
			}		
		}





		/// <summary>
		/// Removes the specified name.
		/// </summary>
		/// <param name="name">The name key.</param>
		/// <returns></returns>
		/// <exception cref="T:System.InvalidOperationException">You cannot update the currently readonly collection.</exception>
		/// <exception cref="T:System.UnauthorizedAccessException">You cannot delete this element from the collection in the current context, due permissions.</exception>
		/// <exception cref="unexpectederrorexception:System.ApplicationException">Not expected an unexpected error occurred. For further information, see Logging.</exception>
		/// <exception cref="entitynotfoundexception:System.Collections.Generic.KeyNotFoundException">No metadataentry was found for :name'.</exception>
		public override bool Remove(string name)
		{
			if(IsReadOnly) {
				throw new InvalidOperationException(Messages.Error_CollectionCurrentlyReadOnly);
			}
			if(!CanDelete) {
				throw new UnauthorizedAccessException(Messages.Error_PermissionCantDelete);
			}	
			if(!Contains(name)) {
				return true;
			}

			
			try {
				var metadataEntry = this.CurrentElements.FirstOrDefault(p => p.Name == name);
				
				if(metadataEntry==null) {
					throw new UnexpectedErrorException(Messages.Message_FoundButNull);
				}

				// Same bookkeeping as removal by ObjectId: only stored marks go to
				// DeletedElements.
				bool result = this.CurrentElements.Remove(metadataEntry); 
				
				if(metadataEntry.UniqueId != 0) {
					DeletedElements.Add(metadataEntry);
				} 
				
				return result;
			}
			finally {
				SetReadOnly(this, false);
			}		
		}

		/// <summary>
		/// Removes the specified item.
		/// </summary>
		/// <param name="item">The item.</param>
		/// <returns></returns>
		/// <exception cref="T:System.InvalidOperationException">You cannot update the currently readonly collection.</exception>
		/// <exception cref="T:System.UnauthorizedAccessException">You cannot delete this element from the collection in the current context, due permissions.</exception>
		/// <exception cref="unexpectederrorexception:System.ApplicationException">Not expected an unexpected error occurred. For further information, see Logging.</exception>
		public bool Remove(IUserMark item)
		{
			item = Guard.ArgumentNotNull(item, nameof(item)); 

			return this.Remove(item.ObjectId);
		}
		#endregion
		
		#region Constructor
		
		/// <summary>
		/// Initializes a new instance of the <see cref="UserMarks" /> class.
		/// </summary>
		/// <param name="tableObjectId">The table object id.</param>
		public UserMarks(Guid tableObjectId) : base()
		{
			this.TableObjectId = tableObjectId; 
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="UserMarks" /> class.
		/// </summary>
		/// <param name="table">The <see cref="ITableDescriptor"/>.</param>
		public UserMarks(ITableDescriptor table) : base()
		{
			this.Table = Guard.ArgumentNotNull(table, nameof(table));
		}

		internal UserMarks(Guid tableObjectId, IMetadataContext context) : base()
		{
			// Internal constructors take the metadata context directly, and it is set before
			// Table, because the TableEntry lookup resolves through it.
			this.MetadataInstance = context; 
			this.TableObjectId = tableObjectId; 
		}

		internal UserMarks(ITableDescriptor table, IMetadataContext context): base()
		{
			this.MetadataInstance = context; 
			this.Table = Guard.ArgumentNotNull(table, nameof(table));
		}
		#endregion
	}
}
