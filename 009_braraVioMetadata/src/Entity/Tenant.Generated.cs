namespace braraVio.Metadata.Entity
{
	using braraVio.Data.Messages;

	using Autofac;
	using braraVio.Common.ComponentModel;
	using braraVio.Common.Contracts.Json;
	using braraVio.Common.Diagnostics;
	using braraVio.Common.Extensions;
	using braraVio.Data.Common.Entity;
	using braraVio.Data.Contracts;
	using braraVio.Data.Contracts.Entity;
	using braraVio.Metadata.Public.Model;
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.ComponentModel;
	using System.ComponentModel.DataAnnotations;
	using System.Data;
	using System.Linq;
	using System.Text.RegularExpressions;

	[System.ComponentModel.DataAnnotations.Schema.Table("Tenants")]
	public class Tenant : TitledEntity, ITenant, IEntityWithProperties
	{

		/// <summary>
		/// Defines the syntax <see cref="PropertyFormat" />.
		/// </summary>
		public const string PropertyFormat = "Name [ObjectId]";

		/// <summary>
		/// Defines the syntax <see cref="PropertyFormatPattern" />.
		/// </summary>
		public const string PropertyFormatPattern = @"^.*\[{1}[0-9A-F]{8}[-]?([0-9A-F]{4}[-]?){3}[0-9A-F]{12}\]{1}$";

		/// <summary>
		/// Defines the syntax <see cref="_logger" />.
		/// </summary>
		private static readonly log4net.ILog _logger = LoggerExtensions.Logger(typeof(Tenant));

		/// <summary>
		/// Gets the syntax AsPropertyValue.
		/// </summary>
		public string AsPropertyValue
		{
			get
			{
				return Tenant.ToPropertyValue(this);
			}
		}

		/// <summary>
		/// Gets or sets the display name.
		/// </summary>
		[System.ComponentModel.DataAnnotations.Schema.NotMapped]
		public string DisplayName{get{return Title;}set{Title = value;}}

		/// <summary>
		/// Gets or sets a value indicating whether the tenant is built in.
		/// </summary>
		public bool IsBuiltIn{get{return _isBuiltIn;}protected set{SetPropertyValue(ref _isBuiltIn, value);}}

		/// <summary>
		/// Gets the logger.
		/// </summary>
		protected override log4net.ILog Logger
		{
			get
			{
				return _logger;
			}
		}

		/// <summary>
		/// Gets or sets the master tenant object id.
		/// </summary>
		public System.Guid MasterTenantObjectId{get{return _masterTenantObjectId;}internal set{SetPropertyValue(ref _masterTenantObjectId, value);}}

		/// <summary>
		/// Gets or sets the permission.
		/// </summary>
		[System.ComponentModel.DataAnnotations.Schema.ForeignKey("PermissionObjectId")]
		public virtual IPermission Permission
		{
			get
			{
				return _permission;
			}

			set
			{
				_permission = value;
				// Keeps the foreign key in step with the navigation value; assigning null clears
				// the key.
				PermissionObjectId = value?.ObjectId;
			}			
		}

		/// <summary>
		/// Gets or sets the permission object id.
		/// </summary>
		[System.ComponentModel.DataAnnotations.Schema.Column("PermissionObjectId")]
		internal System.Guid? PermissionObjectId{get{return _permissionObjectId;}set{SetPropertyValue(ref _permissionObjectId, value);}}

		/// <summary>
		/// Gets or sets the SQL cookie.
		/// </summary>
		[System.ComponentModel.DataAnnotations.Schema.Column("Cookie")]
		public System.Int32 SqlCookie{get{return _sqlCookie;}set{SetPropertyValue(ref _sqlCookie, value);}}

		/// <summary>
		/// Defines the _authorizedPermissions.
		/// </summary>
		private IOrgTenantPermissions _authorizedPermissions;

		/// <summary>
		/// Defines the _authorizedUsers.
		/// </summary>
		private ITenantUsers _authorizedUsers;

		/// <summary>
		/// Defines the _isBuiltIn.
		/// </summary>
		private bool _isBuiltIn;

		/// <summary>
		/// Defines the _masterTenantObjectId.
		/// </summary>
		private System.Guid _masterTenantObjectId;

		/// <summary>
		/// Defines the _permission.
		/// </summary>
		private IPermission _permission;

		/// <summary>
		/// Defines the _permissionObjectId.
		/// </summary>
		private System.Guid? _permissionObjectId;

		/// <summary>
		/// Defines the _sqlCookie.
		/// </summary>
		private System.Int32 _sqlCookie;

		/// <summary>
		/// Gets the permissions.
		/// </summary>
		[System.ComponentModel.DataAnnotations.Schema.NotMapped]
		public IEnumerable<IPermission> Permissions 
		{
			get
			{
				using (DataContext context = CreateSafeDataContext<DataContext>())
				{
					// The access vectors are loaded with ToList before the join because the
					// permissions come from the security context, not the database, so the join
					// has to run in memory while the context is still open.
					return context.AccessVectors.Where(p => p.ReferenceObjectId == this.ObjectId).ToList().Join(ComponentFactory.GetService<Security.Contracts.ISecurityContext>().Permissions, 
						o => o.OwnerObjectId,  
						i => i.ObjectId,
						(vector, perm) => perm);
				}
			}
		}

		/// <summary>
		/// Gets the users.
		/// </summary>
		[System.ComponentModel.DataAnnotations.Schema.NotMapped]
		public ITenantUsers Users
		{
			get 
			{
				// The user list is resolved and refreshed once on first access and then reused for
				// the life of this instance.
				if (_authorizedUsers == null)
				{
					_authorizedUsers = Scope.Resolve<ITenantUsers>(new Autofac.TypedParameter(typeof(ITenant), this));
					_authorizedUsers.Refresh(false);
				}

				return _authorizedUsers;
			}
		}

		/// <summary>
		/// The AssignToPermission.
		/// </summary>
		/// <param name="permission">The permission<see cref="IPermission"/>.</param>
		/// <param name="accessMode">The accessMode<see cref="AccessMode"/>.</param>
		public void AssignToPermission(Data.Contracts.Entity.IPermission2 permission, Data.Contracts.ComponentModel.AccessMode accessMode)
		{
			// check if the particular permission is already assigned to this tenant
			if (!Permissions.Contains(permission))
			{
				// grant access for the specific AccessMode.				
				this.GrantAccess(permission, accessMode);
			}
		}

		/// <summary>
		/// The CreateDataContext.
		/// </summary>
		/// <typeparam name="TContext">.</typeparam>
		/// <returns>The <see cref="TContext"/>.</returns>
		protected override TContext CreateDataContext<TContext>()
		{
			return ComponentFactory.GetService<Contracts.IMetadataContext>().Scope.Resolve<TContext>();
		}

		/// <summary>
		/// The FromPropertyValue.
		/// </summary>
		/// <param name="propertyValue">The propertyValue<see cref="string"/>.</param>
		/// <returns>The <see cref="ITenant"/>.</returns>
		public static ITenant FromPropertyValue(string propertyValue)
		{
			// Throws FormatException for text that does not match the "Name [ObjectId]" form; only
			// the id is used for the lookup.
			return ComponentFactory.CurrentScope.Resolve<Contracts.IMetadataFacade>().GetTenant(ObjectIdFromPropertyValue(propertyValue));
		}

		/// <summary>
		/// The NameFromPropertyValue.
		/// </summary>
		/// <param name="propertyValue">The propertyValue<see cref="string"/>.</param>
		/// <returns>The <see cref="string"/>.</returns>
		/// <exception cref="FormatException">.</exception>
		public static string NameFromPropertyValue(string propertyValue)
		{
			if (!Regex.IsMatch(propertyValue, PropertyFormatPattern, RegexOptions.IgnoreCase))
			{
				throw new FormatException(string.Format(Resources.Error_InvalidFormat, "Property Value"));
			}

			// The format check only proves a bracketed id ends the text; the name is then taken as
			// everything before the last opening bracket, trimmed of surrounding spaces.
			return Regex.Match(propertyValue, @"^.*(?=\[)", RegexOptions.IgnoreCase).Value.Trim();
		}

		/// <summary>
		/// The ObjectIdFromPropertyValue.
		/// </summary>
		/// <param name="propertyValue">The propertyValue<see cref="string"/>.</param>
		/// <returns>The <see cref="Guid"/>.</returns>
		/// <exception cref="FormatException">.</exception>
		public static Guid ObjectIdFromPropertyValue(string propertyValue)
		{
			if(!Regex.IsMatch(propertyValue, PropertyFormatPattern, RegexOptions.IgnoreCase))
			{
				throw new FormatException(string.Format(Resources.Error_InvalidFormat, "Property Value"));
			}

			// The pattern keeps the opening bracket and stops before the closing one, so trimming
			// '[' leaves just the id for Guid.Parse, which accepts it with or without hyphens and
			// in either case.
			return Guid.Parse(Regex.Match(propertyValue, @"\[[0-9A-F]{8}[-]?([0-9A-F]{4}[-]?){3}[0-9A-F]{12}", RegexOptions.IgnoreCase).Value.Trim('['));
		}

		/// <summary>
		/// The Save.
		/// </summary>
		/// <typeparam name="TContext">.</typeparam>
		/// <param name="context">The context<see cref="TContext"/>.</param>
		public override void Save<TContext>(TContext context)
		{
			DataContext dataContext = Guard.ArgumentIsOfType<DataContext>(context);

			if (!CanUpdate)
			{
				throw new System.UnauthorizedAccessException(Resources.Error_PermissionCantUpdate);
			}

			// Extra data properties are saved on their own before the tenant, even when the tenant
			// itself is unchanged.
			if(InternalDataProperties != null && InternalDataProperties.IsModified)
			{
				InternalDataProperties.Save(dataContext);
			}

			// check if we have a valid master tenant and use built in master if we don't
			if (MasterTenantObjectId == Guid.Empty)
			{
				MasterTenantObjectId = ComponentFactory.GetService<Metadata.Contracts.ILegacyMetadataContext>().MasterTenant.ObjectId;
			}

			// if the unique id is 0, then we need to insert the new record
			if (UniqueId == 0)
			{
				dataContext.Tenants.Add(this);
				(_authorizedPermissions as TenantPermissions)?.Save(dataContext);
			}
			else if (IsModified || (InternalDataProperties?.IsModified ?? false))
			{
				// get the previous record from the database
				Tenant previousRecord = dataContext.Tenants.Find(ObjectId);
				if (previousRecord == null)
				{
					throw new Data.Contracts.Diagnostics.EntityNotFoundException(ObjectId);
				}

				// detach the previous record so that this instance can take its place
				context.Entry(previousRecord).State = System.Data.Entity.EntityState.Detached;

				// mark this record as modified so that its changes are written to the database
				context.Entry(this).State = System.Data.Entity.EntityState.Modified;
				(_authorizedPermissions as TenantPermissions)?.Save(dataContext);
			}

			// The modified flag is cleared on every path, including when nothing was written.
			IsModified = false;
		}

		/// <summary>
		/// Gets the scope.
		/// </summary>
		protected override Autofac.ILifetimeScope Scope
		{
			get
			{
				return this.MetadataInstance.Scope;
			}
		}
		
		/// <summary>
		/// The ToPropertyValue.
		/// </summary>
		/// <param name="tenant">The tenant<see cref="ITenant"/>.</param>
		/// <returns>The <see cref="string"/>.</returns>
		public static string ToPropertyValue(ITenant tenant)
		{
			// The whole result is upper-cased, so the name does not survive a round trip in its
			// original case; the id parse is case-insensitive and unaffected.
			return PropertyFormat.Replace("Name", tenant.Name).Replace("ObjectId", tenant.ObjectId.ToStringWithoutBraces()).ToUpperInvariant();
		}

		/// <summary>
		/// The ToString.
		/// </summary>
		/// <returns>The <see cref="string"/>.</returns>
		public override string ToString()
		{
			return $"Tenant: {ObjectId} [{DisplayName}{ (IsBuiltIn ? "|builtIn" : "") }{ (ObjectId == _masterTenantObjectId ? "|master" : "") }]";
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="Tenant"/> class.
		/// </summary>
		public Tenant()
		{
			RegisterAccessorsWithCache(Scope.Resolve<Common.Cache.IBraraVioCache>());
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="Tenant"/> class.
		/// </summary>
		/// <param name="context">The context<see cref="Metadata.Contracts.IMetadataContext"/>.</param>
		internal Tenant(Metadata.Contracts.IMetadataContext context)
		{
			MetadataInstance = context;

			RegisterAccessorsWithCache(Scope.Resolve<Common.Cache.IBraraVioCache>());
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="Tenant"/> class.
		/// </summary>
		/// <param name="objectId">The objectId<see cref="System.Guid"/>.</param>
		public Tenant(System.Guid objectId) : this()
		{
			ObjectId = objectId;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="Tenant"/> class.
		/// </summary>
		/// <param name="objectId">The objectId<see cref="System.Guid"/>.</param>
		/// <param name="isBuiltIn">The isBuiltIn<see cref="bool"/>.</param>
		public Tenant(System.Guid objectId, bool isBuiltIn) : this(objectId)
		{
			IsBuiltIn = isBuiltIn;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="Tenant"/> class.
		/// </summary>
		/// <param name="objectId">The objectId<see cref="System.Guid"/>.</param>
		/// <param name="name">The name<see cref="string"/>.</param>
		/// <param name="isBuiltIn">The isBuiltIn<see cref="bool"/>.</param>
		public Tenant(System.Guid objectId, string name, bool isBuiltIn) : this(objectId, isBuiltIn)
		{
			Name = name;
		}

		/// <summary>
		/// Registers the access vector accessors with the cache so that they are loaded once per
		/// key and reused for the lifetime configured in the metadata context.
		/// </summary>
		/// <param name="localCache">The common.cache.<see cref="IBraraVioCache"/>.</param>
		protected override void RegisterAccessorsWithCache(Common.Cache.IBraraVioCache localCache)
		{
			// check if we already have our accessors registered. We don't need to register again.
			if (localCache.IsRegistered(typeof(IEnumerable<IAccessVector>)))
			{
				return;
			}

			// since this is the first time we are registering a descriptor for this class, we will
			// create a new descriptor specifically for this class so that we can link the cache
			// functionality to this entitybase method.
			Common.Cache.ICacheDescriptor cacheDescriptor = Scope.Resolve<Common.Cache.ICacheDescriptor>(new Autofac.TypedParameter(typeof(Type), typeof(IEnumerable<IAccessVector>)));

			// set the creator function for the cache item using the descriptor.
			cacheDescriptor.Creator = (object key) =>
			{
				// our key this time is a guid or a string that contains a guid within it. determine if
				// we were passed a guid and parse out of a string if necessary.
				Guid yourKey = Guid.Empty;
				// A string key must be a bare parsable Guid; Guid.Parse throws on anything else
				// rather than returning an empty value.
				if (key is string)
				{
					yourKey = Guid.Parse(key.ToString());
				}
				else if (key is Guid)
				{
					Guid objectId = (Guid)key;
					yourKey = objectId;
				}

				// if we cannot parse out the guid, throw an argument exception
				if (yourKey == Guid.Empty)
				{
					throw new ArgumentException("An empty Guid is NOT a valid key");
				}

				LoggerExtensions.Logger(this).Debug("Looking up accessors for TableDescriptor {0} for caching.", yourKey);
				using (DataContext dataContext = CreateSafeDataContext<DataContext>())
				{
					// retrieve the access vectors that reference the key
					IEnumerable<AccessVector> accessVector = dataContext.AccessVectors.Where(p => p.ReferenceObjectId == yourKey).ToList().AsEnumerable();

					// write the resultset to the cache so that we don't have to hit the SQL server
					// every single time and can just refer to the cache.
					localCache.Put<IEnumerable<IAccessVector>>(accessVector, yourKey);
					LoggerExtensions.Logger(this).Debug("Added accessors for TableDescriptor with GUID {0} to the cache.", yourKey);

					// return the cached results
					return accessVector;
				}
			};

			// The configured expiration is read as a number of seconds, e.g. 300 gives a
			// five-minute lifetime.
			cacheDescriptor.Lifetime = TimeSpan.FromSeconds(((Metadata.Contracts.ISharedMetadataContext)ComponentFactory.GetService<Metadata.Contracts.IMetadataContext>()).CacheExpiration);

			localCache.RegisterCache<IEnumerable<IAccessVector>>(cacheDescriptor);
		}
	}

	[System.ComponentModel.DataAnnotations.Schema.Table("TenantPermissions")]
	public class TenantPermission : braraVio.Data.Common.Entity.DataEntityWithCreationInfo
	{
		/// <summary>
		/// Defines the _logger.
		/// </summary>
		private static readonly log4net.ILog _logger = braraVio.Common.Diagnostics.LoggerExtensions.Logger(typeof(TenantPermission));

		/// <summary>
		/// Defines the _isBlocked.
		/// </summary>
		private bool _isBlocked;

		/// <summary>
		/// Initializes a new instance of the <see cref="TenantPermission"/> class.
		/// </summary>
		public TenantPermission() { }

		/// <summary>
		/// Initializes a new instance of the <see cref="TenantPermission"/> class.
		/// </summary>
		/// <param name="tenant">The tenant<see cref="ITenant"/>.</param>
		/// <param name="permission">The permission<see cref="IPermission"/>.</param>
		public TenantPermission(ITenant tenant, IPermission permission)
		{
			Tenant = tenant;
			Permission = permission;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="TenantPermission"/> class.
		/// </summary>
		/// <param name="context">The context<see cref="Metadata.Contracts.IMetadataContext"/>.</param>
		internal TenantPermission(Metadata.Contracts.IMetadataContext context)
		{
			MetadataInstance = context;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="TenantPermission"/> class.
		/// </summary>
		/// <param name="tenant">The tenant<see cref="ITenant"/>.</param>
		/// <param name="permission">The permission<see cref="IPermission"/>.</param>
		/// <param name="context">The context<see cref="Metadata.Contracts.IMetadataContext"/>.</param>
		internal TenantPermission(ITenant tenant, IPermission permission, Metadata.Contracts.IMetadataContext context)
		{
			MetadataInstance = context;
			Tenant = tenant;
			Permission = permission;
		}

		/// <summary>
		/// Gets the Logger.
		/// </summary>
		protected override log4net.ILog Logger { get { return _logger; } }

		/// <summary>
		/// Gets or sets a value indicating whether IsBlocked.
		/// </summary>
		public bool IsBlocked
		{
			get
			{
				return _isBlocked;
			}

			set
			{
				if(_isBlocked == value)
				{
					return;
				}

				_isBlocked = value;
				OnPropertyChanged(nameof(IsBlocked));
			}
		}

		/// <summary>
		/// Gets or sets the Permission.
		/// </summary>
		[System.ComponentModel.DataAnnotations.Schema.NotMapped]
		public virtual braraVio.Data.Contracts.IPermission Permission
		{
			get
			{
				// The permission is looked up from the security context on every read, never
				// cached here, and a missing id throws instead of returning null.
				var permission = braraVio.Common.ComponentModel.ComponentFactory.GetService<braraVio.Security.Contracts.ISecurityContext>().Permissions.FirstOrDefault(p => p.ObjectId == this.PermissionObjectId);
				if (permission == null)
				{
					throw new braraVio.Data.Contracts.Diagnostics.EntityNotFoundException(this.PermissionObjectId, braraVio.Data.Messages.Resources.Error_PermissionNotFound);
				}

				return permission;
			}

			set
			{
				// A null permission is rejected because the key it sets is not nullable.
				braraVio.Common.Diagnostics.Guard.ArgumentNotNull(value, nameof(Permission));
				PermissionObjectId = value.ObjectId;
			}
		}

		/// <summary>
		/// Gets or sets the PermissionObjectId.
		/// </summary>
		public virtual System.Guid PermissionObjectId { get; set; }

		/// <summary>
		/// Gets the Scope.
		/// </summary>
		protected override Autofac.ILifetimeScope Scope
		{
			get
			{
				return ((braraVio.Data.Contracts.IContextBase)MetadataInstance).Scope;
			}
		}

		/// <summary>
		/// Gets or sets the Tenant.
		/// </summary>
		[System.ComponentModel.DataAnnotations.Schema.NotMapped]
		public virtual braraVio.Data.Contracts.Entity.ITenant Tenant
		{
			get
			{
				return TenantEntity;
			}

			set
			{
				// Only the concrete Tenant type is accepted, since the navigation property that
				// the data context maps is of that type.
				braraVio.Common.Diagnostics.Guard.ArgumentIsOfType<Tenant>(value);
				TenantEntity = (Tenant)value;
				TenantObjectId = value.ObjectId;
			}
		}

		/// <summary>
		/// Gets or sets the TenantEntity.
		/// </summary>
		[System.ComponentModel.DataAnnotations.Schema.ForeignKey("TenantObjectId")]
		public virtual Tenant TenantEntity { get; set; }

		/// <summary>
		/// Gets or sets the TenantObjectId.
		/// </summary>
		public virtual System.Guid TenantObjectId { get; set; }

		/// <summary>
		/// The CreateDataContext.
		/// </summary>
		/// <typeparam name="TContext">.</typeparam>
		/// <returns>The <see cref="TContext"/>.</returns>
		protected override TContext CreateDataContext<TContext>()
		{
			return Scope.Resolve<TContext>(new Autofac.TypedParameter(typeof(string), ((braraVio.Data.Contracts.IContextReference)MetadataInstance).ConnectionString));
		}

		/// <summary>
		/// The Save.
		/// </summary>
		/// <typeparam name="TContext">.</typeparam>
		/// <param name="context">The context<see cref="TContext"/>.</param>
		public override void Save<TContext>(TContext context)
		{
			if (!CanUpdate)
			{
				throw new System.UnauthorizedAccessException(braraVio.Data.Messages.Resources.Error_PermissionCantUpdate);
			}

			// A link is identified by its tenant and permission pair, not by its own key.
			var record = context.Set<TenantPermission>().FirstOrDefault(p =>
							p.TenantObjectId == this.TenantObjectId &&
							p.PermissionObjectId == this.PermissionObjectId);

			if (record == null)
			{
				if (TenantEntity != null)
				{
					// The related tenant is attached as Unchanged so that adding this link does
					// not also insert the tenant a second time.
					context.Entry(TenantEntity).State = System.Data.Entity.EntityState.Unchanged;
				}

				context.Entry(this).State = System.Data.Entity.EntityState.Added;
			}
			else if (IsModified)
			{				
				// The stored copy is detached so that this instance can be tracked in its place
				// with the same key.
				context.Entry(record).State = System.Data.Entity.EntityState.Detached;
				context.Entry(this).State = System.Data.Entity.EntityState.Modified;
			}

			IsModified = false;
		}
	}
}
