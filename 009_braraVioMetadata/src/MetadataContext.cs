/*
 * Gives one database instance's metadata layer: lazily created collections (settings properties,
 * tenants, table and field descriptors, persisted variables, custom functions), access-vector
 * permission checks and edits, login and session state, and one explicit transaction at a time.
 * Most data methods open a short-lived DataContext built on this instance, run one query or save,
 * and dispose it. Collections are created on first access, either resolved from the Autofac Scope
 * or constructed directly, and kept in fields for reuse; add and remove events from the
 * descriptor, variable and tenant collections are re-raised on pool threads through
 * CollectionChanged. The current tenant is kept as a local property of the security user, and each
 * scope change re-registers the local cache types. BeginTransaction must come before
 * CommitTransaction or RollbackTransaction, which take the cookie it returns.
 */
using Autofac;
using Autofac.Core;
using log4net;
using braraVio.Common;
using braraVio.Common.Contracts.Configuration;
using braraVio.Common.Cache;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Data;
using braraVio.Data.Common;
using braraVio.Data.Common.Entity;
using braraVio.Data.Common.Extensions;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Collections;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Extensions;
using braraVio.Data.Messages;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Contracts.ComponentModel;
using braraVio.Metadata.Contracts.Diagnostics;
using braraVio.Metadata.Entity;
using braraVio.Metadata.Extensions;
using braraVio.Metadata.Public;
using braraVio.Metadata.Public.Model;
using braraVio.Metadata.Shared;
using braraVio.Security.Contracts;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Data;
using System.Data.Entity;
using System.Data.Entity.Core.Objects;
using System.Data.Entity.Infrastructure;
using System.Data.SqlClient;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using TB.ComponentModel;

namespace braraVio.Metadata
{
	using Data = braraVio.Metadata.Entity;
	using Tenant = braraVio.Metadata.Entity.Tenant;

	/// <summary>
	/// Uses Scope, ScopeChanged, InstanceId, ConcurrencyRetries and CacheExpiration without
	/// declaring them, so they come from the base context.
	/// </summary>
	public sealed class MetadataContext : SharedMetadataContext, ILegacyMetadataContext
	{
		#region Constructors
		public MetadataContext(string connectionString)
			: base(connectionString)
		{
			// Each scope change runs RegisterCaches; that method checks IsRegistered first, so
			// repeated events do not register a cache type twice.
			ScopeChanged += OnScopeChanged;
		}

		/// <summary>
		/// Runs on the finalizer thread when the instance is collected, detaching the scope handler
		/// added in the constructor.
		/// </summary>
		~MetadataContext()
		{
			ScopeChanged -= OnScopeChanged;
			UnregisterCaches();
		}
		#endregion Constructors

		#region Fields

		private static readonly ILog _logger = braraVio.Common.Diagnostics.LoggerExtensions.Logger(typeof(MetadataContext));
		/// <summary>
		/// Keyed by the transaction's hash code, which BeginTransaction returns as the cookie; it
		/// holds at most one entry because BeginTransaction refuses to start while any entry
		/// exists.
		/// </summary>
		private readonly ConcurrentDictionary<int, DbContextTransaction> _pendingTransactions =
			new ConcurrentDictionary<int, DbContextTransaction>();

		public const string FallbackCustomerId = "00000000";
		private ITenant _currentTenant;
		private IBraraVioCache _localCache;
		private ITenant _masterTenant;
		/// <summary>
		/// Created by BeginTransaction and disposed and cleared by CommitTransaction or
		/// RollbackTransaction, so it is non-null only while a transaction is pending.
		/// </summary>
		private Data.DataContext _tempContext;

		/// <summary>
		/// Each of these is filled on first read by the matching property below and then reused for
		/// the life of the instance.
		/// </summary>
		private IDataProperties _properties;
		private IFieldDescriptors _fieldDescriptors;
		private IPersistedVariables _persistedVariables;
		private ITableDescriptors _tableDescriptors;
		private ITenants _tenants;
		private ICustomFunctions _customFunctions;
		private ISecurityContext _securityInstance;

		#endregion Fields

		#region Events

		/// <summary>
		/// Raised only through OnCollectionChanged, which ScheduleOnCollectionChanged calls inside
		/// Task.Run, so subscribers are called on a pool thread, not on the thread that changed the
		/// collection.
		/// </summary>
		private event NotifyCollectionChangedEventHandler _collectionChanged;

		public event NotifyCollectionChangedEventHandler CollectionChanged
		{
			add => _collectionChanged += value;
			remove => _collectionChanged -= value;
		}

		private void OnCollectionChanged(object sender, NotifyCollectionChangedEventArgs args)
		{
			_collectionChanged?.Invoke(sender, args);
		}

		#endregion Events

		#region Properties

		public bool IsLicenseUpdateDisabled { get; set; } = true;
		public ITenant CurrentTenant
		{
			get
			{
				// Once resolved, the cached tenant wins; later changes to the user's stored
				// property are not re-read.
				if (_currentTenant != null) return _currentTenant;

				// Without a current user there is nowhere to read the stored tenant from, so this
				// fails instead of falling back to the master tenant.
				if (SecurityInstance?.CurrentUser == null)
					throw new InvalidOperationException(Resources.Error_NoCurrentUser);
				var tenantPropertyValue = SecurityInstance.CurrentUser.GetLocalProperty("CurrentTenant")?.Value as string;

				// No stored value means the user has never chosen a tenant, so the master tenant
				// is used.
				if (tenantPropertyValue == null)
					_currentTenant = MasterTenant;
				else
				{
					// Only the ObjectId is taken from the parsed value; the tenant itself is
					// looked up in Tenants, and an id with no match throws
					// EntityNotFoundException.
					var id = Tenant.FromPropertyValue(tenantPropertyValue).ObjectId;
					_currentTenant = Tenants.Find(id) ?? throw new EntityNotFoundException(id);
				}

				return _currentTenant;
			}
			set
			{
				// Null resets to the master tenant. The setter expects SecurityInstance and its
				// CurrentUser to be present, because it writes the choice back to the user's local
				// property.
				if (value is null)
					value = MasterTenant;
				_currentTenant = value;

				SecurityInstance.CurrentUser.SetLocalProperty("CurrentTenant", _currentTenant.AsPropertyValue);
			}
		}

		public PolicyRestrictionLevel DefaultPolicyRestriction
		{
			get
			{
				// With no stored level the policy is Relaxed; a stored value is converted to the
				// enum by the To extension.
				if (Properties.Contains("Database.Settings.PolicyRestrictionLevel"))
					return Properties["Database.Settings.PolicyRestrictionLevel"].Value.To<PolicyRestrictionLevel>();
				return PolicyRestrictionLevel.Relaxed;
			}
		}

		protected string ContextTagValue { get; set; } = "metadataContext";

		protected string InstanceIdTagValue { get; set; } = "Database.Settings.InstanceId";

		/// <summary>
		/// The parent object for all global properties
		/// </summary>
		protected string PropertiesTagValue { get; set; } = "Database.Settings";

		/// <summary>
		/// Each read builds a new context that the caller owns and must dispose; BeginTransaction
		/// keeps the one it gets in _tempContext.
		/// </summary>
		internal IOrgDataContext DataContext => new Data.DataContext(this);

		/// <summary>
		/// The base instance is cast with as, so a base instance of another type leaves the field
		/// null and the cast is tried again on the next read.
		/// </summary>
		public ISecurityContext SecurityInstance => _securityInstance ?? (_securityInstance = base.SecurityInstance as ISecurityContext);

		protected ILog Logger =>_logger;

		#region Implementation of IMetadataContext

		public ITenant MasterTenant
		{
			get
			{
				if (_masterTenant != null)
					return _masterTenant;

				// The master tenant is parsed from the stored settings value and cached; unlike
				// CurrentTenant it is not looked up in Tenants.
				var propertyValue = Properties["Database.Settings.MasterTenant"].Value as string;

				if (string.IsNullOrEmpty(propertyValue))
					throw new EntityNotFoundException("MasterTenant");

				_masterTenant = Tenant.FromPropertyValue(propertyValue);
				return _masterTenant;
			}
		}

		public IDataProperties Properties
		{
			get
			{
				if (_properties != null)
					return _properties;

				// The instance id is passed as the Guid constructor parameter, making this
				// instance the parent of the resolved property set.
				var parentId = InstanceId;
				_properties = Scope.Resolve<IOrgDataProperties>(
					new TypedParameter(typeof(Guid), parentId));
				_properties.Name = "Database.Settings";
				// Refreshed only when first created; later reads return the same object without
				// reloading.
				_properties.Refresh();
				return _properties;
			}
		}

		public IEnumerable<IAccessVector> ReferencingAccessors
		{
			get
			{
				// ToList runs the query before the context is disposed, and each read returns a
				// new list of vectors that reference this instance.
				using (var context = new Data.DataContext(this))
					return context.AccessVectors.Where(p => p.ReferenceObjectId == InstanceId).ToList();
			}
		}

		/// <summary>
		/// Set by the Login overloads; the credential Login reads it to detect a session that is
		/// already logged in.
		/// </summary>
		public ISessionInfo SessionInfo { get; private set; }

		/// <summary>
		/// Creates a new instance of the specified context sharing the same connection as this instance
		/// </summary>
		/// <typeparam name="TContext">The expected type</typeparam>
		/// <returns>The new context instance</returns>
		public TContext CreateDataContext<TContext>()
		{
			// The new context shares this instance and has automatic change detection turned off,
			// so edits to tracked entities are not seen at save unless the caller sets entry state
			// or calls DetectChanges.
			var context = new Data.DataContext(this);
			context.Configuration.AutoDetectChangesEnabled = false;
			// The double cast compiles for any TContext and throws InvalidCastException at run
			// time when the type does not fit a DataContext.
			return (TContext)(object)context;
		}

		public IUsers Users { get { throw new NotSupportedException(); } }

		public ICustomFunctions CustomFunctions
		{
			get
			{
				if (_customFunctions != null)
					return _customFunctions;

				// Refreshed only once, when first resolved, and not hooked to CollectionChanged,
				// unlike the descriptor, variable and tenant collections.
				_customFunctions = Scope.Resolve<ICustomFunctions>();
				_customFunctions.Refresh();
				return _customFunctions;
			}
		}
		public IFieldDescriptors FieldDescriptors
		{
			get
			{
				if (_fieldDescriptors == null)
				{
					_fieldDescriptors = Scope.Resolve<IFieldDescriptors>();
					// Hooked once at creation so this collection's add and remove events reach
					// CollectionChanged subscribers.
					_fieldDescriptors.CollectionChanged += ScheduleOnCollectionChanged;
				}

				return _fieldDescriptors;
			}
		}

		public IPersistedVariables PersistedVariables
		{
			get
			{
				if (_persistedVariables != null)
					return _persistedVariables;

				// Built directly on this context rather than resolved from Scope.
				_persistedVariables = new Data.PersistedVariables(this);
				_persistedVariables.CollectionChanged += ScheduleOnCollectionChanged;
				return _persistedVariables;
			}
		}
		public ITableDescriptors TableDescriptors
		{
			get
			{
				if (_tableDescriptors == null)
				{
					
					// Built directly on this context rather than resolved from Scope.
					_tableDescriptors = new Data.TableDescriptors(this);
					_tableDescriptors.CollectionChanged += ScheduleOnCollectionChanged;
				}

				return _tableDescriptors;
			}
		}

		public ITenants Tenants
		{
			get
			{
				if (_tenants == null)
				{
					// This collection is also what the CurrentTenant getter searches by id.
					_tenants = Scope.Resolve<ITenants>();
					_tenants.CollectionChanged += ScheduleOnCollectionChanged;
				}

				return _tenants;
			}
		}

		/// <summary>
		/// Gets a value indicating if a ISharedSecurity entity is permitted to perform the given operation on the given entity
		/// </summary>
		/// <param name="trusteeObjectId">ObjectId of the trustee</param>
		/// <param name="referenceObjectId">ObjectId of the entity</param>
		/// <param name="mode">Operation permission mode flag</param>
		/// <returns>True if operation is permitted, otherwise false</returns>
		/// <remarks>This implementation is meant to only be called internally</remarks>
		public bool CheckAccess(Guid trusteeObjectId, Guid referenceObjectId, AccessMode mode)
		{
			try
			{
				using (var context = new Data.DataContext(this))
				{
					// A vector for the exact trustee and object pair decides through its own
					// CheckAccess.
					var accessVector = context.AccessVectors.FirstOrDefault(p =>
						p.OwnerObjectId == trusteeObjectId && p.ReferenceObjectId == referenceObjectId);
					// With no pair vector, access is allowed only when the object has no vectors
					// at all. For example, an object with a vector only for trustee A denies
					// trustee B, while an object with no vectors allows everyone.
					if (accessVector == null)
						return !context.AccessVectors.Any(p => p.ReferenceObjectId == referenceObjectId);
					return accessVector.CheckAccess(mode);
				}
			}
			catch (Exception e)
			{
				// Any failure, including a database error, is logged and treated as denial.
				_logger.Error(e, $"FAILED CheckAccess for '{trusteeObjectId}' on '{referenceObjectId}'");
				return false;
			}
		}

		public void ClearCaches()
		{
		}

		/// <summary>
		/// Removes all referencing access control entries
		/// </summary>
		public void ClearAccess(Guid? trustee, Guid? referenceObjectId, bool setDefault = true)
		{
			// At least one filter is required, so the call can never match every vector in the
			// table.
			if (trustee == null && referenceObjectId == null)
				throw new ArgumentNullException();

			try
			{
				using (var context = new Data.DataContext(this))
				{
					// A null trustee selects by object, a null object selects by trustee, and both
					// together select the single pair.
					var accessVectors = trustee == null ?
						context.AccessVectors.Where(p => p.ReferenceObjectId == referenceObjectId)
						: referenceObjectId == null
						? context.AccessVectors.Where(p => p.OwnerObjectId == trustee)
						: context.AccessVectors.Where(p => p.ReferenceObjectId == referenceObjectId && p.OwnerObjectId == trustee);

					if (!accessVectors.Any())
						return;


					// With setDefault the rows stay and only their five flags go back to null, so
					// the object still counts as having vectors in CheckAccess; without it the
					// rows are deleted.
					foreach (var accessVector in accessVectors)
						if (setDefault)
						{
							accessVector.IsCanCreate = null;
							accessVector.IsCanDelete = null;
							accessVector.IsCanExecute = null;
							accessVector.IsCanRead = null;
							accessVector.IsCanUpdate = null;
						}
						else
						{
							context.AccessVectors.Remove(accessVector);
						}
					context.SaveChanges();
				}
			}
			catch (Exception e)
			{
				_logger.Error(e, $"FAILED removing permissions");
				throw;
			}
			finally
			{
				// Runs on every exit, including the early return when nothing matched and the
				// rethrow after a failure.
				ClearAccessorCache(trustee);
			}
		}

		private void ClearAccessorCache(Guid? trustee)
		{
			LocalCache.RemoveByKey<IEnumerable<IAccessVector>>(trustee);
		}

		/// <summary>
		/// Changes
		/// </summary>
		public bool ChangeAccess(Guid referenceObjectId, Guid ownerObjectId, AccessMode accessType, bool? value)
		{
			try
			{
				using (var context = new Data.DataContext(this))
				{
					// The single save is wrapped in its own transaction and rolled back on any
					// failure before the exception goes to the outer handler, which logs it and
					// returns false instead of throwing.
					var update = context.Database.BeginTransaction();
					try
					{
						// When the pair has no vector yet, a new one is created here and inserted
						// below.
						var accessor = context.AccessVectors.FirstOrDefault(p =>
								p.ReferenceObjectId == referenceObjectId && p.OwnerObjectId == ownerObjectId)
							?? new AccessVector(ownerObjectId, referenceObjectId);
						// Each flag in accessType is tested on its own, so Read | Update sets both
						// IsCanRead and IsCanUpdate to value, and a null value resets them to the
						// default.
						if ((accessType & AccessMode.Create) == AccessMode.Create)
							accessor.IsCanCreate = value;
						if ((accessType & AccessMode.Delete) == AccessMode.Delete)
							accessor.IsCanDelete = value;
						if ((accessType & AccessMode.Execute) == AccessMode.Execute)
							accessor.IsCanExecute = value;
						if ((accessType & AccessMode.Read) == AccessMode.Read)
							accessor.IsCanRead = value;
						if ((accessType & AccessMode.Update) == AccessMode.Update)
							accessor.IsCanUpdate = value;

						// A UniqueId of 0 marks a vector not yet stored; otherwise the entry is
						// marked Modified, so every column is written.
						context.Entry(accessor).State = accessor.UniqueId == 0 ?
							EntityState.Added : EntityState.Modified;

						context.SaveChanges();
						update.Commit();
					}
					catch
					{
						update?.Rollback();
						throw;
					}

					return true;
				}
			}
			catch (Exception e)
			{
				_logger.Error(e);
				return false;
			}
		}

		public bool CheckReadAccessForTrustee(IDataEntityBase trustee, IDataEntityBase entity)
		{
			IEnumerable<IAccessVector> accessList;
			// Users are checked with their permissions included; both branches follow the
			// hierarchy recursively.
			if (trustee is IUser)
				accessList = GetAccessVectorsForUser(trustee.ObjectId, true, true);
			else
				accessList = GetAccessVectorsForPermission(trustee.ObjectId, true);
			var all = accessList.Where(p => p.ReferenceObjectId == entity.ObjectId).ToList();
			// An explicit read denial in any matching vector wins over every grant.
			if (all.Any(p => p.IsCanRead.HasValue && p.IsCanRead.Value == false))
				return false;
			if (!all.Any())
				if (entity is IPermissionAccess ipa)
				{
					// For an object with no vectors for this trustee, a read grant held by any
					// other accessor restricts the object to those holders, so this trustee is
					// refused.
					if (ipa.ReferencingAccessors.Any(p => p.IsCanRead.HasValue && p.IsCanRead.Value))
						return false;
					return DefaultPolicyRestriction != PolicyRestrictionLevel.Restricted;
				}

			// Otherwise any grant allows read, and vectors whose IsCanRead is null fall through to
			// the policy: such vectors give false under Restricted and true under Relaxed.
			return all.Any(p => p.IsCanRead ?? false) || DefaultPolicyRestriction != PolicyRestrictionLevel.Restricted;
		}

		public TContext CreateSafeDataContext<TContext>(IDataEntityBase entity)
		{
			// Tries to reuse the ObjectContext the entity was loaded from; a null entity or one
			// with no context gets a fresh context instead.
			var referent = entity?.GetObjectContextFromEntity();
			if (referent == null)
				return CreateDataContext<TContext>();

			try
			{
				// Autofac builds TContext with the entity's ObjectContext and a false bool as
				// constructor arguments.
				return Scope.Resolve<TContext>(new TypedParameter(typeof(ObjectContext), referent), new TypedParameter(typeof(bool), false));
			}
			catch (ObjectDisposedException)
			{
				// The entity's original context has already been disposed, so a fresh context is
				// created.
				return CreateDataContext<TContext>();
			}
		}

		public IEnumerable<IOrgAccessKey> GetAccessTrusteesFor(Guid referenceObjectId)
		{
			try
			{
				// The context is disposed when this method returns; the result comes from the
				// context's GetAccessTrusteesFor method, and failures are logged and rethrown.
				using (var context = new Data.DataContext(this))
				{
					return context.GetAccessTrusteesFor(referenceObjectId);
				}
			}
			catch (Exception e)
			{
				_logger.Error(e);
				throw;
			}
		}

		public async Task<IEnumerable<IOrgAccessKey>> GetAccessTrusteesForAsync(Guid referenceObjectId)
		{
			try
			{
				using (var context = new Data.DataContext(this))
				{
					// Awaiting inside the using keeps the context alive until the query completes.
					return await context.GetAccessTrusteesForAsync(referenceObjectId);
				}
			}
			catch (Exception e)
			{
				_logger.Error(e);
				throw;
			}
		}

		/// <summary>
		/// Gets the collection of effective AccessVectors for a specified object
		/// </summary>
		/// <param name="entityObjectId">Object to get AccessVectors for</param>
		/// <param name="trusteeObjectId">Object querying AccessVectors</param>
		/// <param name="recursive">True to recursively enumerate .Owner.Parent</param>
		/// <returns>Collection of AccessVectors</returns>
		public IEnumerable<IAccessVector> GetAccessVectors(Guid entityObjectId, Guid? trusteeObjectId = null, bool recursive = true)
		{
			try
			{
				// A null trustee means the current user, so a logged-in user is needed for that
				// case.
				if (trusteeObjectId == null)
					trusteeObjectId = SecurityInstance.CurrentUser.ObjectId;
				using (var context = new Data.DataContext(this))
				{
					return context.GetAccessVectors(entityObjectId, trusteeObjectId.Value, recursive);
				}
			}
			catch (Exception e)
			{
				_logger.Error(e, $"FAILED querying access vectors on '{entityObjectId}' for '{trusteeObjectId}'; recursive=" + (recursive ? "true" : "false"));
				throw;
			}
		}

		public IEnumerable<IAccessVector> GetAccessVectorsForPermission(Guid permissionObjectId, bool recursive = false)
		{
			try
			{
				using (var context = new Data.DataContext(this))
				{
					return context.GetAccessVectorsForPermission(permissionObjectId, recursive);
				}
			}
			catch (Exception e)
			{
				_logger.Error(e);
				throw;
			}
		}

		public IEnumerable<IOwnedAccessVector> GetAccessVectorsForUser(Guid userObjectId, bool includePermissions = false, bool recursive = false)
		{
			try
			{
				using (var context = new Data.DataContext(this))
				{
					return context.GetAccessVectorsForUser(userObjectId, includePermissions, recursive);
				}
			}
			catch (Exception e)
			{
				_logger.Error(e);
				throw;
			}
		}

		/// <summary>
		/// Returns the collection of access vectors (with nulls) for the given entity
		/// </summary>
		/// <param name="entityObjectId">The object to get vectors for</param>
		/// <returns>The collection of access vectors</returns>
		public IEnumerable<IAccessVector> GetAllAccessVectors(Guid entityObjectId)
		{
			try
			{
				using (var context = new Data.DataContext(this))
				{
					return context.GetAccessVectors(entityObjectId);
				}
			}
			catch (Exception e)
			{
				// The id is written without braces and in upper case in the log.
				_logger.Error(e, $"FAILED retrieving AccessVectors for entry '" + entityObjectId.ToStringWithoutBraces().ToUpperInvariant() + "'");
				throw;
			}
		}

		public async Task<IEnumerable<ICustomFunction>> GetCustomFunctionsAsync(Guid objectId = default, string name = null)
		{
			try
			{
				using (var context = new Data.DataContext(this))
				{
					return await context.GetCustomFunctionsAsync(objectId, name);
				}
			}
			catch (Exception e)
			{
				_logger.Error(e);
				throw;
			}
		}

		public IEnumerable<IFieldDescriptor> GetFieldDescriptorsFor(Guid tableObjectId)
		{
			try
			{
				using (var context = new Data.DataContext(this))
				{
					return context.GetFieldDescriptorsForTable(tableObjectId);
				}
			}
			catch (Exception e)
			{
				_logger.Error(e);
				throw;
			}
		}

		public async Task<IEnumerable<IFieldDescriptor>> GetFieldDescriptorsForTableAsync(Guid tableObjectId)
		{
			try
			{
				using (var context = new Data.DataContext(this))
				{
					// With ConfigureAwait(false) the rest of the method, including disposal of the
					// context, may run on a pool thread.
					return await context.GetFieldDescriptorsForTableAsync(tableObjectId)
						.ConfigureAwait(false);
				}
			}
			catch (Exception e)
			{
				_logger.Error(e);
				throw;
			}
		}

		public async Task<IIndexDescriptor> GetIndexDescriptorByObjectId(Guid objectId)
		{
			try
			{
				using (var context = new Data.DataContext(this))
				{
					// FindAsync returns null when no descriptor has that id.
					return await context.IndexDescriptors.FindAsync(objectId);
				}
			}
			catch (Exception e)
			{
				_logger.Error(e);
				throw;
			}
		}

		public async Task<IEnumerable<IIndexDescriptor>> GetIndexDescriptorsForTableAsync(Guid tableObjectId)
		{
			try
			{
				using (var context = new Data.DataContext(this))
				{
					return await context.GetIndexDescriptorsForTableAsync(tableObjectId)
						.ConfigureAwait(false);
				}
			}
			catch (Exception e)
			{
				_logger.Error(e);
				throw;
			}
		}

		/// <summary>
		/// Gets the persisted variable with the given id, or null when there is none.
		/// </summary>
		public IPersistedVariable GetPersistedVariable(Guid objectId) =>
			PersistedVariables.Contains(objectId) ? PersistedVariables[objectId] : null;

		/// <summary>
		/// Gets the persisted variable with the given name, or null when there is none.
		/// </summary>
		public IPersistedVariable GetPersistedVariable(string name) =>
			PersistedVariables.Contains(name) ? PersistedVariables.FirstOrDefault(p => p.Name == name) : null;

		/// <summary>
		/// The synchronous lookup runs on a pool thread; if PersistedVariables has not been read
		/// before, the collection is created on that thread.
		/// </summary>
		public Task<IPersistedVariable> GetPersistedVariableAsync(Guid objectId) => Task.Run(() => GetPersistedVariable(objectId));

		public Task<IPersistedVariable> GetPersistedVariableAsync(string name) => Task.Run(() => GetPersistedVariable(name));

		/// <summary>
		/// Returns the entities properties without a reverse lookup on inaccessible properties 
		/// </summary>
		/// <param name="referenceObjectId">The entity to get properties for</param>
		/// <returns>The collection of properties</returns>
		public IEnumerable<IDataProperty> GetSafePropertiesFor(Guid referenceObjectId)
		{

			// Calls a stored procedure with the current user and the object id, so the rows come
			// back filtered for that user; a current user is needed.
			using (var context = new Data.DataContext(this))
			using (var cmd = context.Database.Connection.CreateCommand())
			{
				cmd.CommandType = CommandType.StoredProcedure;
				cmd.CommandText = "[org].[spGetPropertiesFor]";
				cmd.Parameters.Add(new SqlParameter
				{
					ParameterName = "@currentUser",
					Value = SecurityInstance.CurrentUser.ObjectId
				});
				cmd.Parameters.Add(new SqlParameter
				{
					ParameterName = "@referenceObjectId",
					Value = referenceObjectId
				});
				// The command is built on the context's raw connection, which has to be opened and
				// closed explicitly around the call.
				context.Database.Connection.Open();
				try
				{
					using (var reader = cmd.ExecuteReader())
					{
						// Rows are turned into DataProperty objects through Scope; no rows, or any
						// error, which is logged and not rethrown, leads to the empty array below.
						if (reader.HasRows)
							return reader.FromReader<braraVio.Data.Common.Entity.DataProperty>(Scope);
					}

				}
				catch (Exception e)
				{
					_logger.Error(e);
				}
				finally
				{
					context.Database.Connection.Close();
				}
				return new IDataProperty[0];

			}
		}

		/// <summary>
		/// Resolves the tenant from a propertyValue entry
		/// </summary>
		/// <param name="propertyValue">Xml entry data containing the tenantId</param>
		/// <returns>The tenant instance</returns>
		public ITenant GetTenantFromPropertyValue(string propertyValue)
		{
			// Only parses the value; the tenant is not looked up or checked against Tenants.
			return Tenant.FromPropertyValue(propertyValue);
		}
		public IEnumerable<ITenant> GetTenantsFor<TEntity>(IDataEntityBase entity) where TEntity : IDataEntityBase
		{
			Guard.ArgumentNotNull(entity, nameof(entity));

			// TEntity must have a property named Tenants, found by reflection; otherwise
			// InvalidOperationException.
			var prop = typeof(TEntity).GetProperty("Tenants");
			if (prop == null)
				throw new InvalidOperationException();

			if (!(entity is IPermission2) && !(entity is IUser))
				throw new NotSupportedException(string.Format(
					Resources.Error_PropertyNotSupportedByType,
					nameof(IDataUser.Tenants),
					typeof(TEntity).Name));

			// Results are cached per entity ObjectId in the IEnumerable<ITenant> cache that
			// RegisterCaches sets up, so later calls skip the database.
			var tenants = LocalCache.Get<IEnumerable<ITenant>>(entity.ObjectId);
			if (tenants != null)
				return tenants;

			using (var context = new Data.DataContext(this))
			{
				// A tenant belongs to the entity when any access vector owned by the entity
				// references it, whatever that vector's flags are.
				tenants = context.AccessVectors
					.Where(p => p.OwnerObjectId == entity.ObjectId)
					.Join(context.Tenants,
						outer => outer.ReferenceObjectId,
						inner => inner.ObjectId,
						(perm, tent) => tent)
					.ToList();
			}

			LocalCache.Put<IEnumerable<ITenant>>(tenants.AsEnumerable(), entity.ObjectId);
			return tenants;
		}
		public void RecreateDatastore()
		{
			throw new NotSupportedException();
		}
		
		/// <summary>
		/// Logs into the security engine initiates use of the Context and Security instances
		/// </summary>
		/// <param name="credential">Principal ID</param>
		public IMetadataContext Login(NetworkCredential credential, ILoginOptions loginOptions)
		{
			try
			{
				// Without a security instance no login can happen.
				if (SecurityInstance == null)
					throw new OrgInitializationException();
				var sessionInfo = SessionInfo;
				// An existing session with no denial reason is still active, so a second login is
				// refused.
				if (sessionInfo != null && sessionInfo.SecurityDenialReason == InvalidCredentialReason.None)
					throw new DuplicateLoginException();

				// A first attempt is made only when there is no session or the last one was logged
				// off; a session denied for any other reason skips straight to the delayed
				// attempt.
				if (SessionInfo == null || SessionInfo.SecurityDenialReason == InvalidCredentialReason.Logoff)
				{
					SessionInfo = SecurityInstance.Login(credential, loginOptions);
					if (SessionInfo.SecurityDenialReason == InvalidCredentialReason.None)
						return this;
				}
				// After a failed or skipped first attempt, waits 100 ms and tries once more; if
				// that also fails, UnauthorizedAccessException is thrown.
				Thread.Sleep(100);
				SessionInfo = SecurityInstance.Login(credential, loginOptions);
				if (SessionInfo.SecurityDenialReason == InvalidCredentialReason.None)
					return this;
				throw new UnauthorizedAccessException();
			}
			catch (DuplicateLoginException e)
			{
				// Duplicate and refused logins are logged as warnings and other failures as
				// errors; each is rethrown.
				_logger.Warn(e, Resources.Warn_LoginFailed);
				throw;
			}
			catch (UnauthorizedAccessException e)
			{
				_logger.Warn(e, Resources.Warn_LoginFailed);
				throw;
			}
			catch (Exception e)
			{
				_logger.Error(e);
				throw;
			}
		}

		public IMetadataContext Login(ISessionInfo sessionInfo, ILoginOptions options)
		{
			Guard.ArgumentNotNull(sessionInfo, nameof(sessionInfo));
			// Adopts a session that already exists; the session must carry no denial reason.
			if (sessionInfo.SecurityDenialReason != InvalidCredentialReason.None)
				throw new UnauthorizedAccessException();

			SessionInfo = sessionInfo;
			// The session must belong to this context's security instance.
			if (SecurityInstance.InstanceId != sessionInfo.SecurityInstanceId)
				throw new InvalidOperationException();
			return this;
		}

		public void Logoff()
		{
			SecurityInstance?.Logoff();
		}

		public void RemoveAccessor(IAccessVector accessor)
		{
			using (var context = new Data.DataContext(this))
			{
				// Looked up by ObjectId; an accessor that is not stored is silently ignored,
				// unlike the overload below.
				var ret = context.AccessVectors.Find(accessor.ObjectId);
				if (ret is null)
					return;
				context.Entry(ret).State = EntityState.Deleted;
				context.SaveChanges();
			}
		}

		public void RemoveAccessor(Guid referenceObjectId, Guid ownerObjectId)
		{
			using (var context = new Data.DataContext(this))
			{
				var ret = context.AccessVectors.FirstOrDefault(
					p => p.ReferenceObjectId == referenceObjectId &&
						 p.OwnerObjectId == ownerObjectId);
				// A missing pair throws EntityNotFoundException carrying the owner id.
				if (ret is null)
					throw new EntityNotFoundException(ownerObjectId);

				context.Entry(ret).State = EntityState.Deleted;
				context.SaveChanges();
			}
		}

		public void SaveAccessor(IAccessVector accessor)
		{
			using (var context = new Data.DataContext(this))
			{
				// Upsert keyed on the owner and object pair: a new vector is inserted, while an
				// existing one gets all five flags copied from the argument.
				var set = context.AccessVectors.FirstOrDefault(p =>
					p.OwnerObjectId == accessor.OwnerObjectId &&
					p.ReferenceObjectId == accessor.ReferenceObjectId);
				if (set == null)
				{
					context.Entry(accessor).State = EntityState.Added;
				}
				else
				{
					set.IsCanCreate = accessor.IsCanCreate;
					set.IsCanDelete = accessor.IsCanDelete;
					set.IsCanExecute = accessor.IsCanExecute;
					set.IsCanRead = accessor.IsCanRead;
					set.IsCanUpdate = accessor.IsCanUpdate;
					context.Entry(set).State = EntityState.Modified;
				}
				// On a concurrency conflict the conflicting entry is reloaded and the save is
				// tried again. With ConcurrencyRetries at 3, the first two conflicts retry and the
				// third is logged and rethrown; a value of 1 or less rethrows on the first
				// conflict. Single expects exactly one conflicting entry.
				var concurrencyRetries = ConcurrencyRetries;
				bool retry;
				do
				{
					retry = false;
					try
					{
						context.SaveChanges();
					}
					catch (DbUpdateConcurrencyException e)
					{
						if (--concurrencyRetries <= 0)
						{
							_logger.Error(e, Resources.Error_ConcurrencyRetriesExceeded);
							throw;
						}
						retry = true;
						e.Entries.Single().Reload();
					}
				}
				while (retry);
			}
		}

		public void SaveProperty(IDataProperty property)
		{
		}

		public int BeginTransaction()
		{
			// Only one explicit transaction can be open at a time.
			if (_pendingTransactions.Any())
				throw new TransactionInProgressException();

			// The new context and its transaction stay open until CommitTransaction or
			// RollbackTransaction is called with the returned cookie.
			_tempContext = (Data.DataContext)DataContext;
			var transaction = _tempContext.BeginTransaction();
			var key = transaction.GetHashCode();
			if (!_pendingTransactions.TryAdd(key, transaction))
				throw new TransactionException();

			return key;
		}

		public void CommitTransaction(int cookie)
		{
			// An unknown cookie throws NoTransactionException before any work is done.
			if (!_pendingTransactions.ContainsKey(cookie))
				throw new NoTransactionException();

			if (_tempContext == null)
				throw new TransactionException();

			try
			{
				if (!_pendingTransactions.TryGetValue(cookie, out var transaction))
					throw new TransactionException();

				// Pending changes in the transaction's context are saved before the commit.
				_tempContext.SaveChanges();
				transaction.Commit();
			}
			catch (TransactionException)
			{
				throw;
			}
			catch (Exception e)
			{
				_logger.Error(e, "FAILED to commit the transaction!");
				// Failures other than TransactionException are logged and wrapped in
				// TransactionException, so callers see a single exception type.
				throw new TransactionException(e);
			}
			finally
			{
				// The context and its connection end here either way, so the cookie goes too.
				_pendingTransactions.TryRemove(cookie, out _);
				// The context is disposed even after a failed commit, so that cookie cannot be
				// used again and a new BeginTransaction is needed.
				_tempContext?.Dispose();
				_tempContext = null;
			}
		}

		public void RollbackTransaction(int cookie)
		{
			if (!_pendingTransactions.ContainsKey(cookie))
				throw new NoTransactionException();

			try
			{
				if (!_pendingTransactions.TryGetValue(cookie, out var transaction))
					throw new TransactionException();

				// Unlike commit, a failed rollback is rethrown as the original exception after
				// logging.
				transaction.Rollback();
			}
			catch (Exception e)
			{
				_logger.Error(e, "FAILED to rollback the transaction!");
				throw;
			}
			finally
			{
				// The context and its connection end here either way, so the cookie goes too.
				_pendingTransactions.TryRemove(cookie, out _);
				_tempContext?.Dispose();
				_tempContext = null;
			}
		}

		#endregion Implementation of IMetadataContext

		#endregion Properties

		#region Abstract Methods

		/// <summary>
		/// Resolved from Scope on first use and then kept for the life of the instance.
		/// </summary>
		private IBraraVioCache LocalCache => _localCache ?? (_localCache = Scope.Resolve<IBraraVioCache>());
		private void OnScopeChanged(object sender, ScopeEventArgs e)
		{
			RegisterCaches();
		}

		private void RegisterAccessorsWithCache()
		{
		}

		private void RegisterCaches()
		{
			// Each of the four cache types is registered only if absent; the IEnumerable<ITenant>
			// cache backs GetTenantsFor.
			if (!LocalCache.IsRegistered(typeof(IOrgSetting)))
				LocalCache.RegisterCache<IOrgSetting>();
			if (!LocalCache.IsRegistered(typeof(IPermissionTenants)))
				LocalCache.RegisterCache<IPermissionTenants>();
			if (!LocalCache.IsRegistered(typeof(IUserTenants)))
				LocalCache.RegisterCache<IUserTenants>();
			if (!LocalCache.IsRegistered(typeof(IEnumerable<ITenant>)))
				LocalCache.RegisterCache<IEnumerable<ITenant>>();
		}

		private void RegisterTableDecriptorsWithCache(IBraraVioCache localCache)
		{
			ICacheDescriptor cacheDescriptor =
				Scope.Resolve<ICacheDescriptor>(new TypedParameter(typeof(Type),
					typeof(ITableDescriptor)));
			// Accepts a key given as a Guid or as a Guid string; any other key type, or an empty
			// Guid, throws ArgumentException, and a malformed string throws FormatException from
			// Guid.Parse.
			cacheDescriptor.Creator = (key) =>
			{
				Guid id = Guid.Empty;
				if (key is string)
					id = Guid.Parse(key.ToString());
				else if (key is Guid)
					id = (Guid)key;

				if (id == Guid.Empty)
					throw new ArgumentException("An empty Guid is NOT a valid key");

				using (var context = new Data.DataContext(this))
				{
					var result = context.TableDescriptors.Find(id);
					// The loaded descriptor is stored under its id, so the next lookup is served
					// from the cache.
					localCache.Put(result, id);
					return result;
				}
			};
			// The lifetime comes from CacheExpiration, in seconds, and keys are stored with a
			// TDesc_ prefix.
			cacheDescriptor.Lifetime = TimeSpan.FromSeconds(CacheExpiration); // override default cache time
			cacheDescriptor.KeyFormatter = (key) => $"TDesc_{key}";
			localCache.RegisterCache<IEnumerable<IAccessVector>>(cacheDescriptor);
		}

		private void ScheduleOnCollectionChanged(object sender, NotifyCollectionChangedEventArgs args)
		{
			// Only Add and Remove are passed on; Replace, Move and Reset events are dropped.
			switch (args.Action)
			{
				case NotifyCollectionChangedAction.Add:
					// Each event is raised in its own task, so two quick changes may reach
					// subscribers in either order, and an exception thrown by a handler stays in
					// the task instead of reaching the code that changed the collection.
					Task.Run(() =>
					{
						OnCollectionChanged(sender, args);
					});
					break;
				case NotifyCollectionChangedAction.Remove:
					Task.Run(() =>
					{
						OnCollectionChanged(sender, args);
					});
					break;
			}
		}

		private void UnregisterCaches()
		{
		}

		#endregion Abstract Methods

		#region Implementation of IMetadataContextInternal

		Type IMetadataContext.GetType()
		{
			// Returns the runtime type, MetadataContext, through the interface.
			return GetType();
		}

		#endregion Implementation of IMetadataContextInternal
	}
}
