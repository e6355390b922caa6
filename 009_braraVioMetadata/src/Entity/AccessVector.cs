namespace braraVio.Metadata.Entity
{
	using System;
	using System.ComponentModel.DataAnnotations;
	using System.ComponentModel.DataAnnotations.Schema;
	using System.Data.Entity;
	using System.Linq;
	using System.Text;
	using Autofac;
	using braraVio.Common.ComponentModel;
	using braraVio.Common.Diagnostics;
	using Data.Common.Entity;
	using Data.Contracts;
	using Data.Contracts.ComponentModel;
	using Data.Contracts.Diagnostics;
	using Data.Contracts.Entity;
	using braraVio.Metadata.Contracts;
	using log4net;

	[Table("AccessVectors")]
	public sealed class AccessVector : DataEntityWithModificationInfo, IOwnedAccessVector
	{
		private static readonly ILog _logger = braraVio.Common.Diagnostics.LoggerExtensions.Logger(typeof(AccessVector)); 

		private bool? _isCanCreate;

		/// <summary>
		/// Gets the can create.
		/// </summary>
		/// <value>
		/// The can create value.
		/// </value>
		[Column("CanCreate")]
		public bool? IsCanCreate
		{
			get {return _isCanCreate; }
			set {this.SetPropertyValue (ref _isCanCreate, value); }
		}



		private bool? _isCanDelete;

		/// <summary>
		/// Gets the can delete.
		/// </summary>
		/// <value>
		/// The can delete value.
		/// </value>
		[Column("CanDelete")]
		public bool? IsCanDelete
		{
			get {return _isCanDelete; }
			set {this.SetPropertyValue (ref _isCanDelete, value); }
		}

		private bool? _isCanExecute;

		/// <summary>
		/// Gets the can execute.
		/// </summary>
		/// <value>
		/// The can execute.
		/// </value>
		[Column("CanExecute")]
		public bool? IsCanExecute
		{
			get {return _isCanExecute; }
			set {this.SetPropertyValue (ref _isCanExecute, value); }
		}


		private bool? _isCanRead;

		/// <summary>
		/// Gets the can read.
		/// </summary>
		/// <value>
		/// The can read value.
		/// </value>
		[Column("CanRead")]
		public bool? IsCanRead
		{
			get {return _isCanRead; }
			set {this.SetPropertyValue (ref _isCanRead, value); }
		}
	

		private bool? _isCanUpdate;

		/// <summary>
		/// Gets the can update.
		/// </summary>
		/// <value>
		/// The can update value.
		/// </value>
		[Column("CanUpdate")]
		public bool? IsCanUpdate
		{
			get {return _isCanUpdate; }
			set {this.SetPropertyValue (ref _isCanUpdate, value); }
		}


		/// <summary>
		/// Gets a <see cref="T:log4net.ILog"/>  object to be used by logging.
		/// </summary>
		protected override log4net.ILog Logger
		{
			get {
				return _logger;
			}
		}


		/// <summary>
		/// Gets or sets the name.
		/// </summary>
		/// <value>
		/// The name.
		/// </value>
		[NotMapped]
		public override string Name
		{
			get; 
			set;
		}

		/// <summary>
		/// Gets the reference entity object id.
		/// </summary>
		/// <value>
		/// The reference entity object id.
		/// </value>
		public Guid ReferenceObjectId { get; internal set; }



		/// <summary>
		/// Gets the owner entity object id.
		/// </summary>
		/// <value>
		/// The owner entity object id.
		/// </value>
		public Guid OwnerObjectId { get; internal set; }

		/// <summary>
		/// Checks the access.
		/// </summary>
		/// <param name="access">Access.</param>
		/// <returns></returns>
		public bool CheckAccess(AccessMode access)
		{
	        // Every right named in the access flags must be exactly true. A null right (not set)
	        // denies, just as false does. An empty access mode always returns true.
	        return (
	            ( (access & AccessMode.Create) != AccessMode.Create || this.IsCanCreate == true) &&
	            ( (access & AccessMode.Delete) != AccessMode.Delete || this.IsCanDelete == true) &&
	            ( (access & AccessMode.Execute) != AccessMode.Execute || this.IsCanExecute == true) &&
	            ( (access & AccessMode.Read) != AccessMode.Read || this.IsCanRead == true) &&
	            ( (access & AccessMode.Update) != AccessMode.Update || this.IsCanUpdate == true)); 
		}

		/// <summary>
		/// Clears the access for the specified entry.
		/// </summary>
		/// <param name="actor">Permission.</param>
		/// <exception cref="T:System.NotSupportedException">You cannot clear an access rule for this entry.</exception>
		public override void ClearAccess(IDataEntityBase actor, AccessMode permission = AccessMode.Read | AccessMode.Update | AccessMode.Create | AccessMode.Delete)
		{
			// Rights on an access vector are changed through its properties, so the actor-based
			// access operations are not supported.
			throw new NotSupportedException();
		}

		/// <summary>
		/// Denies the access.
		/// </summary>
		/// <param name="actor">Permission.</param>
		/// <param name="permission"></param>
		/// <exception cref="T:System.NotSupportedException">You cannot deny access to this entry.</exception>
		public override void DenyAccess(IDataEntityBase actor, AccessMode permission)
		{
			throw new NotSupportedException();
		}

		/// <summary>
		/// Grants the access.
		/// </summary>
		/// <param name="actor">Permission.</param>
		/// <param name="permission"></param>
		/// <exception cref="T:System.NotSupportedException">You cannot grant access to this entry.</exception>
		public override void GrantAccess(IDataEntityBase actor, AccessMode permission)
		{
			throw new NotSupportedException();
		}

		#region save
		
		protected override TContext CreateDataContext<TContext>()
		{
			return this.Scope.Resolve<TContext>(); 
		}
		
		/// <summary>
		/// Saves this instance internal.
		/// </summary>
		/// <returns></returns>
		public override void Save<TContext>(TContext context)
		{
			try {
				// UniqueId 0 marks a row that has not been saved yet, so it is attached as Added.
				// Otherwise the stored row is found by ObjectId and overwritten only when
				// modified.
				if(this.UniqueId == 0) {
					context.Entry(this).State = EntityState.Added; 
				}
				else if (this.IsModified) {
					var entity = context.Set<AccessVector>().Find(this.ObjectId); 

					if(entity == null) {
						throw new EntityNotFoundException(this.ObjectId); 
					}
				
					// Values are copied onto the tracked instance rather than attaching this one,
					// so an already tracked entity with the same key causes no conflict.
					context.Entry(entity).CurrentValues.SetValues(this);
					context.Entry(entity).State = System.Data.Entity.EntityState.Modified; 
				}

				// The modified flag is cleared before the context saves, so a later failing
				// SaveChanges leaves this vector looking unmodified.
				this.IsModified = false; 
				
			}
			catch(Exception ex) {
				_logger.Error(ex);
				throw;
			}
		}
		#endregion

		/// <summary>
		/// Returns a <see cref="System.String" /> that represents this instance.
		/// </summary>
		/// <returns>
		/// A <see cref="System.String" /> that represents this instance.
		/// </returns>
		public override string ToString()
		{
			StringBuilder sb = new StringBuilder(); 
			
			// Each right is written as its capital letter with a leading space when granted, as
			// "-" plus the capital when denied, and as the lowercase letter when unset. Example: "
			// C-R u d E".
			sb.Append(this.IsCanCreate.HasValue ? (this.IsCanCreate.Value ? " C" : "-C") : " c");
			sb.Append(this.IsCanRead.HasValue ? (this.IsCanRead.Value ? " R" : "-R") : " r");
			sb.Append(this.IsCanUpdate.HasValue ? (this.IsCanUpdate.Value ? " U" : "-U") : " u");
			sb.Append(this.IsCanDelete.HasValue ? (this.IsCanDelete.Value ? " D" : "-D") : " d");
			sb.Append(this.IsCanExecute.HasValue ? (this.IsCanExecute.Value ? " E" : "-E") : " e");

			return string.Format("AccessVector [owner={0}|reference={1}|access={2}", this.OwnerObjectId, this.ReferenceObjectId, sb);
		}
		
		#region constructor
		/// <summary>
		/// Initializes a new instance of the  class.
		/// </summary>
		public AccessVector()
		{
		}


		/// <summary>
		/// Initializes a new instance of the <see cref="AccessVector"/> class.
		/// </summary>
		/// <param name="ownerObjectId">Owner.</param>
		/// <param name="entityObjectId">Reference.</param>
		public AccessVector(Guid ownerObjectId, Guid entityObjectId)
		{
			this.ReferenceObjectId = entityObjectId;
			this.OwnerObjectId = ownerObjectId; 
		} 

		
		/// <summary>
		/// Initializes a new instance of the <see cref="AccessVector"/> class using the specified arguments.
		/// </summary>
		/// <param name="ownerObjectId">Owner.</param>
		/// <param name="entityObjectId">Reference.</param>
		/// <param name="canCreate">if set to <c>true</c> [can create].</param>
		/// <param name="canDelete">if set to <c>true</c> [can delete].</param>
		/// <param name="canExecute">if set to <c>true</c> [can execute].</param>
		/// <param name="canRead">if set to <c>true</c> [can read].</param>
		/// <param name="canUpdate">if set to <c>true</c> [can update].</param>
		public AccessVector (Guid ownerObjectId, Guid entityObjectId, bool canCreate, bool canDelete, bool canExecute,
		                     bool canRead, bool canUpdate): this(ownerObjectId, entityObjectId)
		{
			_isCanCreate = canCreate; 
			_isCanDelete = canDelete;
			_isCanExecute = canExecute; 
			_isCanRead = canRead; 
			_isCanUpdate = canUpdate; 
		}
		
		#endregion
		
		protected override ILifetimeScope Scope
		{
			get {
				if(_scope!=null) {
					return _scope; 
				}

				// The scope is taken from the globally registered metadata context on first use
				// and cached for the lifetime of this vector.
				return _scope = ComponentFactory.GetService<IMetadataContext>().Scope;
			}
		}
	}
}
