using Autofac;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage;
using braraVio.Common;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Shared;
using braraVio.Security.Contracts;
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Linq;
using System.Threading.Tasks;
using TB.ComponentModel;
using FacadeParameter = braraVio.Data.Contracts.ComponentModel.AccessMode;

namespace braraVio.Metadata.SqlProvider
{
    /// <summary>
    /// Represents a Metadata feed.
    /// </summary>
    /// <seealso cref="braraVio.Metadata.Contracts.ISharedMetadataFacade" />
    public class SharedMetadataFacade : ISharedMetadataFacade
    {
        private static readonly log4net.ILog _logger = typeof(SharedMetadataFacade).Logger();
        private Guid _instanceId;
        private Data.Contracts.Entity.IPropertyGroup _instanceProperties;
        private bool _isDisposed;
        private IEnumerable<IAccessVector> _referencingAccessors;
        private ILifetimeScope _scope;
        private ISecurityDataFacade _securityDataFacade;
        private Guid? _userObjectId;

        /// <summary>
        /// Initializes a new instance of the <see cref="SharedMetadataFacade"/> class.
        /// </summary>
        public SharedMetadataFacade()
          : this(ComponentFactory.GetService<IMetadataContext>().ConnectionString,
                 ComponentFactory.GetService<IMetadataContext>().SecurityInstance.CurrentUser.ObjectId)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SharedMetadataFacade"/> class.
        /// </summary>
        public SharedMetadataFacade(string connectionString) =>
            ConnectionString = connectionString;


        /// <summary>
        /// Initializes a new instance of the <see cref="SharedMetadataFacade"/> class.
        /// </summary>
        public SharedMetadataFacade(string connectionString, Guid userObjectId)
          : this(connectionString) => UserObjectId = userObjectId;
        /// <summary>
        /// Each call resolves a new context from this facade's own lifetime scope. The connection
        /// string and user id are matched to the context's constructor by their types, string and
        /// Guid. The caller owns the result and must dispose it. Reading UserObjectId here may
        /// first resolve the security facade.
        /// </summary>
        private MetadataDataContext CreateMetadataContext() => Scope.Resolve<MetadataDataContext>(new TypedParameter(typeof(string), ConnectionString), new TypedParameter(typeof(Guid), UserObjectId));
        private MetadataDataContext CurrentContext { get; set; }

        /// <summary>
        /// Gets or sets the current connection string.
        /// </summary>
        public string ConnectionString { get; }

        /// <summary>
        /// Gets the "instance" id, that is: the id of the object in the data-store.
        /// In this case the TenantId.
        /// </summary>
        /// <value>The instance id.</value>
        public Guid InstanceId
        {
            get
            {
                // We're assuming that the instance settings don't change through out the lifecycle of a program/tenant..
                if (_instanceId != Guid.Empty)
                {
                    return _instanceId;
                }

                // Resolved with the connection string only, so reading InstanceId never touches
                // UserObjectId or the security facade, and cannot fail for lack of a security
                // context.
                using (var context = Scope.Resolve<MetadataDataContext>(new TypedParameter(typeof(string), ConnectionString)))
                {
                    // The stored value is converted to a Guid by the type converter. A missing row
                    // gives Guid.Empty rather than null.
                    return _instanceId = (context.Properties.AsNoTracking().FirstOrDefault(p => p.Name == "Database.Settings.InstanceId")?.Value.To<Guid>() ?? Guid.Empty);
                }
            }
        }

        /// <summary>
        /// Gets the instance properties i.e. contains the applicable properties for this instance.
        /// </summary>
        public IPropertyGroup InstanceProperties
        {
            get
            {
                // Cached for the facade's lifetime once loaded. Only RefreshProperties and
                // RefreshPropertiesAsync replace it.
                if (_instanceProperties != null)
                {
                    return _instanceProperties;
                }

                using (var context = CreateMetadataContext())
                {
                    // InstanceId is evaluated here, which may open a second, short-lived context
                    // while this one is still open.
                    _instanceProperties = context.GetPropertyGroup(InstanceId);

                    return _instanceProperties;
                }
            }
        }

        /// <summary>
        /// Gets the identifier for the (currnet) "master" license.
        /// </summary>
        /// <value>The master license identifier.</value>
        public Guid? MasterLicenseId
        {
            get
            {
                // Evaluated on every read against the cached instance properties. A missing
                // setting or a value that is not a Guid yields null, not an exception.
                var setting = InstanceProperties.Properties.FirstOrDefault(p => p.Name == @"Database.Settings.LicenseId");
                if (setting != null &&
                    Guid.TryParse(setting.ValueAsString, out var id))
                {
                    return id;
                }

                return null;
            }
        }

        /// <summary>
        /// Gets properties for this instance.
        /// </summary>
        /// <value>The properties.</value>
        public IEnumerable<IDataProperty> Properties => InstanceProperties.Properties;

        /// <summary>
        /// Gets the accessors that may reference this metadata store.
        /// </summary>
        /// <value>The referencing accessors.</value>
        public IEnumerable<IAccessVector> ReferencingAccessors
        {
            get
            {
                // Cached after the first load and never refreshed.
                if (_referencingAccessors != null)
                {
                    return _referencingAccessors;
                }

                using (var context = CreateMetadataContext())
                {
                    // ToList materialises the rows before the context is disposed at the end of
                    // the using block. A deferred query would be enumerated later against a
                    // disposed context.
                    _referencingAccessors = context.AccessVectors.AsNoTracking().Where(p => p.OwnerObjectId == InstanceId).ToList();

                    return _referencingAccessors;
                }
            }
        }

        /// <summary>
        /// Gets the user object identifier.
        /// </summary>
        /// <value>The user object identifier.</value>
        public Guid UserObjectId
        {
            // The first read without an explicit value takes the id from the security facade and
            // keeps it. The constructors taking a userObjectId set it directly, so no security
            // lookup happens for them.
            get => _userObjectId ??= SecurityFacade.UserObjectId;
            set => _userObjectId = value;
        }

        /// <summary>
        /// Gets or sets the current <see cref="ISecurityDataFacade" />.
        /// </summary>
        private ISecurityDataFacade SecurityFacade => _securityDataFacade ?? (_securityDataFacade =
                                                          (ComponentFactory.HasService<ISecurityDataFacade>()) ?
                                                          (ComponentFactory.GetService<ISecurityDataFacade>()) :
                                                          (
                                                              (ComponentFactory.HasService<ISharedSecurityContext>()) ?
                                                              (ComponentFactory.GetService<ISharedSecurityContext>().SecurityDataFacade)
                                                                  : ((ComponentFactory.HasService<ISecurityContext>()) ?
                                                                    (ComponentFactory.GetService<ISecurityContext>().SecurityDataFacade) : throw new OrgInitializationException("No Security Context"))
                                                          ));

        /// <summary>
        /// Gets or sets the scope.
        /// </summary>
        /// <value>The scope.</value>
        private ILifetimeScope Scope => _scope ??= ComponentFactory.CurrentScope.BeginLifetimeScope();

        /// <summary>
        /// Begins a transaction.
        /// </summary>
        /// <returns></returns>
        public async Task BeginTransactionAsync()
        {
            // Only one transaction per facade at a time. A non-null CurrentContext means a
            // transaction is open, and every member that checks it routes its work through that
            // context instead of opening its own.
            if (CurrentContext != null) { throw new TransactionInProgressException(); }

            // Guid.Empty counts as no user, so no transaction is started for it.
            if (UserObjectId == Guid.Empty)
            {
                throw new UnauthorizedAccessException(@"FAILED! Cannot create a transaction w/o a known, valid user");
            }

            try
            {
                // Kept in CurrentContext rather than a local so later calls share this context and
                // its transaction until commit or rollback.
                CurrentContext = Scope.Resolve<MetadataDataContext>(new TypedParameter(typeof(string), ConnectionString), new TypedParameter(typeof(Guid), UserObjectId));

                // The connection is opened explicitly so it stays open across calls until
                // CloseConnectionAsync in commit or rollback, instead of being opened and closed
                // per operation.
                await CurrentContext.Database.OpenConnectionAsync();

                await CurrentContext.Database.BeginTransactionAsync();
            }
            catch
            {
                // On any failure the half-built context is disposed and cleared, so the facade
                // returns to non-transactional mode and BeginTransactionAsync can be called again.
                if (CurrentContext != null) { await CurrentContext.DisposeAsync(); }
                CurrentContext = null;

                throw;
            }
        }

        public async Task<DbCommand> BeginTransactionAsyncGetCommand()
        {
            // Same preconditions as BeginTransactionAsync: no open transaction and a known user.
            if (CurrentContext != null) { throw new TransactionInProgressException(); }

            if (UserObjectId == Guid.Empty)
            {
                throw new UnauthorizedAccessException(@"FAILED! Cannot create a transaction w/o a known, valid user");
            }

            try
            {
                CurrentContext = Scope.Resolve<MetadataDataContext>(new TypedParameter(typeof(string), ConnectionString), new TypedParameter(typeof(Guid), UserObjectId));

                await CurrentContext.Database.OpenConnectionAsync();
                await CurrentContext.Database.BeginTransactionAsync();

                // The command uses the transaction's own connection. The caller owns the command,
                // while the context stays current until commit or rollback.
                var command = CurrentContext.Database.GetDbConnection().CreateCommand();
                // With SqlClient, a command on a connection with a pending local transaction must
                // carry that transaction, or execution throws.
                command.Transaction = CurrentContext.Database.CurrentTransaction?.GetDbTransaction();

                return command;
            }
            catch
            {
                // Cleared on failure just as in BeginTransactionAsync.
                if (CurrentContext != null) { await CurrentContext.DisposeAsync(); }
                CurrentContext = null;

                throw;
            }
        }

        /// <summary>
        /// Commits the current transaction..
        /// </summary>
        public async Task CommitTransactionAsync()
        {
            // Commit without a preceding Begin is rejected.
            if (CurrentContext == null) { throw new InvalidOperationException(@"There is no current context"); }


            try
            {
                // Commits only when a transaction is actually present. The connection is still
                // closed and the context released either way.
                if (CurrentContext.Database.CurrentTransaction != null)
                {
                    await CurrentContext.Database.CurrentTransaction.CommitAsync();
                }

                await CurrentContext.Database.CloseConnectionAsync();
                await CurrentContext.DisposeAsync();
            }
            finally
            {
                // The finally block runs even when commit throws, so CurrentContext is always
                // cleared and later calls go back to per-call contexts.
                await CurrentContext.DisposeAsync();
                CurrentContext = null;
            }
        }

        /// <summary>
        /// Determines whether the instance can be dropped.
        /// </summary>
        /// <param name="element">The element.</param>
        /// <returns><c>true</c> if this instance can drop; otherwise, <c>false</c>.</returns>
        public bool CanDrop(IDataEntityBase element)
        {
            // Inside a transaction the shared context is used, so the check sees uncommitted
            // changes made earlier in it. Otherwise a short-lived context is created and disposed.
            if (CurrentContext != null)
            {
                return CurrentContext.CanDrop(element);
            }

            using (var context = CreateMetadataContext())
            {
                return context.CanDrop(element);
            }
        }

        /// <summary>
        /// Sets the default response for a trustee when no ACL is found.
        /// </summary>
        /// <param name="trustee">The trustee.</param>
        /// <param name="referenceObjectId">The reference object id.</param>
        /// <param name="setDefault"><c>true</c> if to place a default auth; <c>false</c> otherwise</param>
        public void ClearAccess(Guid? trustee, Guid? referenceObjectId, bool setDefault = true)
        {
            if (CurrentContext != null)
            {
                CurrentContext.ClearAccess(trustee, referenceObjectId, setDefault);

                return;
            }

            using var context = CreateMetadataContext();
            context.ClearAccess(trustee, referenceObjectId, setDefault);
        }

        /// <summary>
        /// Sets the default response for a trustee when no ACL is found.
        /// </summary>
        /// <param name="trustee">The trustee.</param>
        /// <param name="referenceObjectId">The reference object id.</param>
        /// <param name="setDefault"><c>true</c> if to place a default auth; <c>false</c> otherwise</param>
        public async Task ClearAccessAsync(Guid? trustee, Guid? referenceObjectId, bool setDefault = true)
        {
            if (CurrentContext != null)
            {
                await CurrentContext.ClearAccessAsync(trustee, referenceObjectId, setDefault);

                return;
            }

            await using var context = CreateMetadataContext();
            await context.ClearAccessAsync(trustee, referenceObjectId, setDefault);
        }

        /// <summary>
        /// Denies the access.
        /// </summary>
        /// <param name="trustee">The trustee.</param>
        /// <param name="referenceObjectId">The reference object id.</param>
        /// <param name="accessMode">The access mode.</param>
        /// <param name="setDefault">if set to <c>true</c> [set default].</param>
        public void DenyAccess(Guid trustee, Guid referenceObjectId, FacadeParameter accessMode, bool setDefault = true)
        {
            if (CurrentContext != null)
            {
                CurrentContext.DenyAccess(trustee, referenceObjectId, accessMode, setDefault);

                return;
            }

            using var context = CreateMetadataContext();
            context.DenyAccess(trustee, referenceObjectId, accessMode, setDefault);
        }

        /// <summary>
        /// Denies the access.
        /// </summary>
        /// <param name="trustee">The trustee.</param>
        /// <param name="referenceObjectId">The reference object id.</param>
        /// <param name="accessMode">The access mode.</param>
        /// <param name="setDefault">if set to <c>true</c> [set default].</param>
        public async Task DenyAccessAsync(Guid trustee, Guid referenceObjectId, FacadeParameter accessMode, bool setDefault = true)
        {
            if (CurrentContext != null)
            {
                await CurrentContext.DenyAccessAsync(trustee, referenceObjectId, accessMode, setDefault);

                return;
            }

            await using var context = CreateMetadataContext();
            await context.DenyAccessAsync(trustee, referenceObjectId, accessMode, setDefault);
        }

        /// <summary>
        /// Drops the element from the underlying data-store.
        /// </summary>
        /// <typeparam name="T">The type of the element to be dropped.</typeparam>
        /// <param name="element">The element to be dropped.</param>
        public async Task DropAsync<T>(T element)
        {
            if (CurrentContext != null)
            {
                await CurrentContext.DropAsync(element, false);

                return;
            }

            await using var context = CreateMetadataContext();
            await context.DropAsync(element, false);
        }

        /// <summary>
        /// Executes the query.
        /// </summary>
        /// <param name="query"></param>
        public async Task<IEnumerable<IDataReaderField[]>> ExecuteQueryAsync(string query)
        {
            if (CurrentContext != null)
            {
                return await CurrentContext.ExecuteQueryAsync(query);
            }

            // The awaits stay inside the scope of the using declaration, so the context is
            // disposed only after the query has completed.
            await using var context = CreateMetadataContext();
            return await context.ExecuteQueryAsync(query);
        }

        /// <summary>
        /// Executes the scalar query.
        /// </summary>
        /// <param name="commandText">The command text.</param>
        /// <returns>
        /// the value of the first cell of the first returned row
        /// </returns>
        public object ExecuteScalar(string commandText)
        {
            _logger.Debug("Executing scalar...");

            if (CurrentContext != null)
            {
                return CurrentContext.ExecuteScalar(commandText);
            }

            using (var context = CreateMetadataContext())
            {
                return context.ExecuteScalar(commandText);
            }
        }

        /// <summary>
        /// Executes the scalar query.
        /// </summary>
        /// <param name="commandText">The command text.</param>
        /// <returns>
        /// the value of the first cell of the first returned row
        /// </returns>
        public async Task<object> ExecuteScalarAsync(string commandText)
        {
            _logger.Debug("Executing async scalar...");

            if (CurrentContext != null)
            {
                return await CurrentContext.ExecuteScalarAsync(commandText);
            }

            await using var context = CreateMetadataContext();
            return await context.ExecuteScalarAsync(commandText);
        }

        /// <summary>
        /// Only the script text is passed on. The result is true whenever the script completes, and
        /// failures surface as exceptions.
        /// </summary>
        public async Task<bool> ExecuteScriptAsync(string script, params object[] parameters)
        {
            if (CurrentContext != null)
            {
                await CurrentContext.ExecuteScriptAsync(script, true);

                return true;
            }

            await using var context = CreateMetadataContext();
            await context.ExecuteScriptAsync(script, true);

            return true;
        }

        /// <summary>
        /// Determines whether the specified type exists.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="objectIdOrName">Name of the object id or.</param>
        /// <returns><c>true</c> if exists the specified object id or name; otherwise, <c>false</c>.</returns>
        public bool Exists<T>(object objectIdOrName)
        {
            if (CurrentContext != null)
            {
                return CurrentContext.Exists<T>(objectIdOrName);
            }

            using (var context = CreateMetadataContext())
            {
                return context.Exists<T>(objectIdOrName);
            }
        }

        /// <summary>
        /// Determines whether the specified type exists.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="objectIdOrName">Name of the object id or.</param>
        /// <returns><c>true</c> if exists the specified object id or name; otherwise, <c>false</c>.</returns>
        public async Task<bool> ExistsAsync<T>(object objectIdOrName)
        {
            if (CurrentContext != null)
            {
                return await CurrentContext.ExistsAsync<T>(objectIdOrName);
            }

            await using var context = CreateMetadataContext();
            return await context.ExistsAsync<T>(objectIdOrName);
        }

        /// <summary>
        /// Finds the specified type.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="objectIdOrName"></param>
        /// <returns>T.</returns>
        public T Find<T>(object objectIdOrName)
        {
            if (CurrentContext != null)
            {
                // Only a Guid (looked up by id) or a string (looked up by name) is accepted. Any
                // other type, including null, throws ArgumentException.
                return objectIdOrName switch
                {
                    Guid guid => CurrentContext.Find<T>(guid),
                    string name => CurrentContext.FindByName<T>(name),
                    _ => throw new ArgumentException(@"ObjectId (GUID) or Name (string) expected")
                };
            }

            using (var context = CreateMetadataContext())
            {
                return objectIdOrName switch
                {
                    Guid guid => context.Find<T>(guid),
                    string name => context.FindByName<T>(name),
                    _ => throw new ArgumentException(@"ObjectId (GUID) or Name (string) expected")
                };
            }
        }

        /// <summary>
        /// Finds the specified type.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="objectIdOrName"></param>
        public async Task<T> FindAsync<T>(object objectIdOrName)
        {
            // Same key rules as Find: a Guid or a string, otherwise ArgumentException.
            if (CurrentContext != null)
            {
                return objectIdOrName switch
                {
                    Guid guid => await CurrentContext.FindAsync<T>(guid),
                    string name => await CurrentContext.FindByNameAsync<T>(name),
                    _ => throw new ArgumentException(@"ObjectId (GUID) or Name (string) expected")
                };
            }

            await using var context = CreateMetadataContext();
            return objectIdOrName switch
            {
                Guid guid => await context.FindAsync<T>(guid),
                string name => await context.FindByNameAsync<T>(name),
                _ => throw new ArgumentException(@"ObjectId (GUID) or Name (string) expected")
            };
        }

        /// <summary>
        /// Gets the binary object.
        /// </summary>
        /// <param name="objectId">The object id.</param>
        /// <param name="fullGraph">if set to <c>true</c> [full graph].</param>
        /// <returns>IBinaryObject.</returns>
        public IBinaryObject GetBinaryObject(Guid objectId, bool fullGraph = true)
        {
            if (CurrentContext != null)
            {
                return CurrentContext.GetBinaryObject(objectId, fullGraph);
            }

            using (var context = CreateMetadataContext())
            {
                return context.GetBinaryObject(objectId, fullGraph);
            }
        }

        /// <summary>
        /// Gets the binary object.
        /// </summary>
        /// <param name="objectId">The object id.</param>
        /// <param name="fullGraph">if set to <c>true</c> [full graph].</param>
        /// <returns>IBinaryObject.</returns>
        public async Task<IBinaryObject> GetBinaryObjectAsync(Guid objectId, bool fullGraph = true)
        {
            if (CurrentContext != null)
            {
                return await CurrentContext.GetBinaryObjectAsync(objectId, fullGraph);
            }

            await using var context = CreateMetadataContext();
            return await context.GetBinaryObjectAsync(objectId, fullGraph);
        }

        /// <summary>
        /// Gets a custom function.
        /// </summary>
        /// <param name="objectId">The identifier.</param>
        /// <param name="fullGraph">if set to <c>true</c> [full graph].</param>
        /// <returns></returns>
        public ICustomFunction GetCustomFunction(Guid objectId, bool fullGraph = true)
        {
            if (CurrentContext != null)
            {
                return CurrentContext.GetCustomFunction(objectId, fullGraph);
            }

            using (var context = CreateMetadataContext())
            {
                return context.GetCustomFunction(objectId, fullGraph);
            }
        }

        /// <summary>
        /// Gets a custom function.
        /// </summary>
        /// <param name="objectId">The identifier.</param>
        /// <param name="fullGraph">if set to <c>true</c> [full graph].</param>
        /// <returns></returns>
        public async Task<ICustomFunction> GetCustomFunctionAsync(Guid objectId, bool fullGraph = true)
        {
            if (CurrentContext != null)
            {
                return await CurrentContext.GetCustomFunctionAsync(objectId, fullGraph);
            }

            await using var context = CreateMetadataContext();
            return await context.GetCustomFunctionAsync(objectId, fullGraph);
        }

        /// <summary>
        /// Gets the detail relation.
        /// </summary>
        /// <param name="referenceObjectId">The reference object id.</param>
        /// <param name="fullGraph">if set to <c>true</c> [full graph].</param>
        /// <returns>IEnumerable&lt;IRelationDescriptor&gt;.</returns>
        public async Task<IEnumerable<IRelationDescriptor>> GetDetailRelationsAsync(Guid referenceObjectId, bool fullGraph = false)
        {
            if (CurrentContext != null)
            {
                return await CurrentContext.GetDetailRelationsAsync(referenceObjectId, fullGraph);
            }

            await using var context = CreateMetadataContext();
            return await context.GetDetailRelationsAsync(referenceObjectId, fullGraph);
        }

        /// <summary>
        /// Gets the field descriptor.
        /// </summary>
        /// <param name="fieldObjectId">The field object id.</param>
        /// <param name="fullGraph">if set to <c>true</c> [full graph].</param>
        /// <returns>IFieldDescriptor.</returns>
        public IFieldDescriptor GetFieldDescriptor(Guid fieldObjectId, bool fullGraph = true)
        {
            if (CurrentContext != null)
            {
                return CurrentContext.GetFieldDescriptor(fieldObjectId, fullGraph);
            }

            using (var context = CreateMetadataContext())
            {
                return context.GetFieldDescriptor(fieldObjectId, fullGraph);
            }
        }

        /// <summary>
        /// Gets the field descriptor.
        /// </summary>
        /// <param name="fieldObjectId">The field object id.</param>
        /// <param name="fullGraph">if set to <c>true</c> [full graph].</param>
        /// <returns>IFieldDescriptor.</returns>
        public async Task<IFieldDescriptor> GetFieldDescriptorAsync(Guid fieldObjectId, bool fullGraph = true)
        {
            if (CurrentContext != null)
            {
                return await CurrentContext.GetFieldDescriptorAsync(fieldObjectId, fullGraph);
            }

            await using var context = CreateMetadataContext();
            return await context.GetFieldDescriptorAsync(fieldObjectId, fullGraph);
        }

        /// <summary>
        /// Gets the index.
        /// </summary>
        /// <param name="objectId">The object id.</param>
        /// <param name="fullGraph">if set to <c>true</c> [full graph].</param>
        /// <returns>IIndexDescriptor.</returns>
        public IIndexDescriptor GetIndex(Guid objectId, bool fullGraph = true)
        {
            if (CurrentContext != null)
            {
                return CurrentContext.GetIndex(objectId, fullGraph);
            }

            using (var context = CreateMetadataContext())
            {
                return context.GetIndex(objectId, fullGraph);
            }
        }

        /// <summary>
        /// Gets the index.
        /// </summary>
        /// <param name="objectId">The object id.</param>
        /// <param name="fullGraph">if set to <c>true</c> [full graph].</param>
        /// <returns>IIndexDescriptor.</returns>
        public async Task<IIndexDescriptor> GetIndexAsync(Guid objectId, bool fullGraph = true)
        {
            if (CurrentContext != null)
            {
                return await CurrentContext.GetIndexAsync(objectId, fullGraph);
            }

            await using var context = CreateMetadataContext();
            return await context.GetIndexAsync(objectId, fullGraph);
        }

        /// <summary>
        /// Gets the indices.
        /// </summary>
        /// <param name="tableObjectId">The table object id.</param>
        /// <param name="fullGraph">if set to <c>true</c> [full graph].</param>
        /// <returns>IEnumerable&lt;IIndexDescriptor&gt;.</returns>
        public IEnumerable<IIndexDescriptor> GetIndexes(Guid tableObjectId, bool fullGraph = false)
        {
            if (CurrentContext != null)
            {
                return CurrentContext.GetIndexes(tableObjectId, fullGraph);
            }

            using (var context = CreateMetadataContext())
            {
                return context.GetIndexes(tableObjectId, fullGraph);
            }
        }

        /// <summary>
        /// Gets the indices.
        /// </summary>
        /// <param name="tableObjectId">The table object id.</param>
        /// <param name="fullGraph">if set to <c>true</c> [full graph].</param>
        /// <returns>IEnumerable&lt;IIndexDescriptor&gt;.</returns>
        public async Task<IEnumerable<IIndexDescriptor>> GetIndexesAsync(Guid tableObjectId, bool fullGraph = false)
        {
            if (CurrentContext != null)
            {
                return await CurrentContext.GetIndexesAsync(tableObjectId, fullGraph);
            }

            await using var context = CreateMetadataContext();
            return await context.GetIndexesAsync(tableObjectId, fullGraph);
        }

        /// <summary>
        /// Gets the instance identifier. This is the identifier in the datastore, i.e. tenant id in this case.
        /// </summary>
        /// <returns>Guid.</returns>
        public Guid GetInstanceId()
        {
            // Unlike the InstanceId property, this queries on every call and caches nothing.
            // Inside a transaction it reads through the shared context.
            if (CurrentContext != null)
            {
                var instanceId = CurrentContext.Properties.AsNoTracking().FirstOrDefault(p => p.Name == @"Database.Settings.InstanceId");

                // A missing setting row gives Guid.Empty.
                return (instanceId?.Value.To<Guid>()) ?? Guid.Empty;
            }

            using (var context = CreateMetadataContext())
            {
                var instanceId = context.Properties.AsNoTracking().FirstOrDefault(p => p.Name == @"Database.Settings.InstanceId");

                return (instanceId?.Value.To<Guid>()) ?? Guid.Empty;
            }
        }

        /// <summary>
        /// Gets the instance identifier. This is the identifier in the datastore, i.e. tenant id in this case.
        /// </summary>
        /// <returns>Guid.</returns>
        public async Task<Guid> GetInstanceIdAsync()
        {
            if (CurrentContext != null)
            {
                var instanceId = await CurrentContext.Properties.AsNoTracking().FirstOrDefaultAsync(p => p.Name == @"Database.Settings.InstanceId");

                return (instanceId?.Value.To<Guid>()) ?? Guid.Empty;
            }

            await using var context = CreateMetadataContext();
            var instance = await context.Properties.AsNoTracking().FirstOrDefaultAsync(p => p.Name == @"Database.Settings.InstanceId");

            return (instance?.Value.To<Guid>()) ?? Guid.Empty;
        }

        /// <summary>
        /// Gets the list.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="referenceObjectId">The reference object id.</param>
        /// <param name="fullGraph">if set to <c>true</c> [full graph].</param>
        /// <returns>IEnumerable&lt;T&gt;.</returns>
        public IEnumerable<T> GetList<T>(Guid? referenceObjectId = default(Guid?), bool fullGraph = false)
        {
            if (CurrentContext != null)
            {
                return CurrentContext.GetList<T>(referenceObjectId, fullGraph);
            }

            using (var context = CreateMetadataContext())
            {
                return context.GetList<T>(referenceObjectId, fullGraph);
            }
        }

        /// <summary>
        /// Gets the list.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="referenceObjectId">The reference object id.</param>
        /// <param name="fullGraph">if set to <c>true</c> [full graph].</param>
        /// <returns>IEnumerable&lt;T&gt;.</returns>
        public async Task<IEnumerable<T>> GetListAsync<T>(Guid? referenceObjectId = default(Guid?), bool fullGraph = false)
        {
            if (CurrentContext != null)
            {
                return await CurrentContext.GetListAsync<T>(referenceObjectId, fullGraph);
            }

            await using var context = CreateMetadataContext();
            return await context.GetListAsync<T>(referenceObjectId, fullGraph);
        }

        /// <summary>
        /// Gets the master relation.
        /// </summary>
        /// <param name="referenceObjectId">The reference object id.</param>
        /// <param name="fullGraph">if set to <c>true</c> [full graph].</param>
        /// <returns>IEnumerable&lt;IRelationDescriptor&gt;.</returns>
        public async Task<IEnumerable<IRelationDescriptor>> GetMasterRelationsAsync(Guid referenceObjectId, bool fullGraph = false)
        {
            if (CurrentContext != null)
            {
                return await CurrentContext.GetMasterRelationsAsync(referenceObjectId, fullGraph);
            }

            await using var context = CreateMetadataContext();
            return await context.GetMasterRelationsAsync(referenceObjectId, fullGraph);
        }

        /// <summary>
        /// Gets the next free tenant cookie.
        /// </summary>
        /// <returns>System.Int32.</returns>
        public int GetNextFreeTenantCookie()
        {
            if (CurrentContext != null)
            {
                return CurrentContext.GetNextFreeTenantCookie();
            }

            using (var context = CreateMetadataContext())
            {
                return context.GetNextFreeTenantCookie();
            }
        }

        /// <summary>
        /// Gets the persisted variable.
        /// </summary>
        /// <param name="objectId">The object id.</param>
        /// <param name="fullGraph">if set to <c>true</c> [full graph].</param>
        /// <returns>System.Object.</returns>
        public IPersistedVariable GetPersistedVariable(Guid objectId, bool fullGraph = true)
        {
            if (CurrentContext != null)
            {
                return CurrentContext.GetPersistedVariable(objectId, fullGraph);
            }

            using (var context = CreateMetadataContext())
            {
                return context.GetPersistedVariable(objectId, fullGraph);
            }
        }

        /// <summary>
        /// Gets the persisted variable.
        /// </summary>
        /// <param name="objectId">The object id.</param>
        /// <param name="fullGraph">if set to <c>true</c> [full graph].</param>
        /// <returns>System.Object.</returns>
        public async Task<IPersistedVariable> GetPersistedVariableAsync(Guid objectId, bool fullGraph = true)
        {
            if (CurrentContext != null)
            {
                return await CurrentContext.GetPersistedVariableAsync(objectId, fullGraph);
            }

            await using var context = CreateMetadataContext();
            return await context.GetPersistedVariableAsync(objectId, fullGraph);
        }

        /// <summary>
        /// This method gets the specified property value.
        /// </summary>
        /// <param name="propertyGroup">The property group.</param>
        /// <param name="propertyName">The name of the property.</param>
        /// <returns>The value of the property.</returns>
        public IDataProperty GetProperty(Guid propertyGroup, string propertyName)
        {
            if (CurrentContext != null)
            {
                // Untracked read. Returns null when the group has no property of that name.
                return CurrentContext.Properties.AsNoTracking().FirstOrDefault(p => p.ReferenceObjectId == propertyGroup && p.Name == propertyName);
            }

            using (var context = CreateMetadataContext())
            {
                return context.Properties.AsNoTracking().FirstOrDefault(p => p.ReferenceObjectId == propertyGroup && p.Name == propertyName);
            }
        }

        /// <summary>
        /// This method gets the specified property value.
        /// </summary>
        /// <param name="propertyGroup">The property group.</param>
        /// <param name="propertyName">The name of the property.</param>
        /// <returns>The value of the property.</returns>
        public async Task<IDataProperty> GetPropertyAsync(Guid propertyGroup, string propertyName)
        {
            if (CurrentContext != null)
            {
                return await CurrentContext.Properties.AsNoTracking().FirstOrDefaultAsync(p => p.ReferenceObjectId == propertyGroup && p.Name == propertyName);
            }

            await using var context = CreateMetadataContext();
            return await context.Properties.AsNoTracking().FirstOrDefaultAsync(p => p.ReferenceObjectId == propertyGroup && p.Name == propertyName);
        }

        /// <summary>
        /// Gets the property group.
        /// </summary>
        /// <param name="groupObjectId">The group object id.</param>
        /// <param name="fullGraph">if set to <c>true</c> [full graph].</param>
        /// <returns>IPropertyGroup.</returns>
        public IPropertyGroup GetPropertyGroup(Guid groupObjectId, bool fullGraph = true)
        {
            if (CurrentContext != null)
            {
                return CurrentContext.GetPropertyGroup(groupObjectId, fullGraph);
            }

            using (var context = CreateMetadataContext())
            {
                return context.GetPropertyGroup(groupObjectId, fullGraph);
            }
        }

        /// <summary>
        /// Gets the property group.
        /// </summary>
        /// <param name="groupObjectId">The group object id.</param>
        /// <param name="fullGraph">if set to <c>true</c> [full graph].</param>
        /// <returns>IPropertyGroup.</returns>
        public async Task<IPropertyGroup> GetPropertyGroupAsync(Guid groupObjectId, bool fullGraph = true)
        {
            if (CurrentContext != null)
            {
                return await CurrentContext.GetPropertyGroupAsync(groupObjectId, fullGraph);
            }

            await using var context = CreateMetadataContext();
            return await context.GetPropertyGroupAsync(groupObjectId, fullGraph);
        }

        /// <summary>
        /// Gets the property value.
        /// </summary>
        /// <param name="propertyGroup">The property group.</param>
        /// <param name="propertyName">Name of the property.</param>
        /// <returns>System.String.</returns>
        public string GetPropertyValue(Guid propertyGroup, string propertyName)
        {
            var property = GetProperty(propertyGroup, propertyName);

            // A missing property and a property with a null value both give null.
            return property?.Value?.ToString();
        }

        /// <summary>
        /// Gets the property value.
        /// </summary>
        /// <param name="propertyGroup">The property group.</param>
        /// <param name="propertyName">Name of the property.</param>
        /// <returns>System.String.</returns>
        public async Task<string> GetPropertyValueAsync(Guid propertyGroup, string propertyName)
        {
            var property = await GetPropertyAsync(propertyGroup, propertyName);

            // Same null rules as GetPropertyValue.
            return property?.Value?.ToString();
        }

        /// <summary>
        /// Gets the relation.
        /// </summary>
        /// <param name="objectId">The object id.</param>
        /// <returns>IRelationDescriptor.</returns>
        public IRelationDescriptor GetRelation(Guid objectId)
        {
            if (CurrentContext != null)
            {
                return CurrentContext.GetRelation(objectId);
            }

            using (var context = CreateMetadataContext())
            {
                return context.GetRelation(objectId);
            }
        }

        /// <summary>
        /// Gets the relation.
        /// </summary>
        /// <param name="objectId">The object id.</param>
        /// <returns>IRelationDescriptor.</returns>
        public async Task<IRelationDescriptor> GetRelationAsync(Guid objectId)
        {
            if (CurrentContext != null)
            {
                return await CurrentContext.GetRelationAsync(objectId);
            }

            await using var context = CreateMetadataContext();
            return await context.GetRelationAsync(objectId);
        }

        /// <summary>
        /// Gets the supported languages.
        /// </summary>
        /// <param name="refresh">if set to <c>true</c> [refresh].</param>
        /// <returns>IEnumerable&lt;ILanguage&gt;.</returns>
        public IEnumerable<ILanguage> GetSupportedLanguages(bool refresh = false)
        {
            if (CurrentContext != null)
            {
                return CurrentContext.GetSupportedLanguages(refresh);
            }

            using (var context = CreateMetadataContext())
            {
                return context.GetSupportedLanguages(refresh);
            }
        }

        /// <summary>
        /// Gets the supported languages.
        /// </summary>
        /// <param name="refresh">if set to <c>true</c> [refresh].</param>
        /// <returns>IEnumerable&lt;ILanguage&gt;.</returns>
        public async Task<IEnumerable<ILanguage>> GetSupportedLanguagesAsync(bool refresh = false)
        {
            if (CurrentContext != null)
            {
                return await CurrentContext.GetSupportedLanguagesAsync(refresh);
            }

            await using var context = CreateMetadataContext();
            return await context.GetSupportedLanguagesAsync(refresh);
        }

        /// <summary>
        /// Gets the table descriptor.
        /// </summary>
        /// <param name="tableObjectId">The table object id.</param>
        /// <param name="fullGraph">if set to <c>true</c> [full graph].</param>
        /// <returns>ITableDescriptor.</returns>
        public ITableDescriptor GetTableDescriptor(Guid tableObjectId, bool fullGraph = true)
        {
            if (CurrentContext != null)
            {
                return CurrentContext.GetTableDescriptor(tableObjectId, fullGraph);
            }

            using (var context = CreateMetadataContext())
            {
                return context.GetTableDescriptor(tableObjectId, fullGraph);
            }
        }

        /// <summary>
        /// Gets the table descriptor.
        /// </summary>
        /// <param name="tableObjectId">The table object id.</param>
        /// <param name="fullGraph">if set to <c>true</c> [full graph].</param>
        /// <returns>ITableDescriptor.</returns>
        public async Task<ITableDescriptor> GetTableDescriptorAsync(Guid tableObjectId, bool fullGraph = true)
        {
            if (CurrentContext != null)
            {
                return await CurrentContext.GetTableDescriptorAsync(tableObjectId, fullGraph);
            }

            await using var context = CreateMetadataContext();
            return await context.GetTableDescriptorAsync(tableObjectId, fullGraph);
        }

        /// <summary>
        /// Gets the tenant.
        /// </summary>
        /// <param name="objectIdOrName">Name of the object id or.</param>
        public ITenant GetTenant(object objectIdOrName)
        {
            // Always uses a fresh context, even while a transaction is open. Keys that are neither
            // a Guid nor a string return null instead of throwing, unlike Find.
            using var context = CreateMetadataContext();
            return (objectIdOrName switch
            {
                Guid objId => context.Tenants.AsNoTracking().FirstOrDefault(p => p.ObjectId == objId),
                string stringVal => context.Tenants.AsNoTracking().FirstOrDefault(p => p.Name == stringVal),
                _ => null
            });
        }

        /// <summary>
        /// Gets the tenant.
        /// </summary>
        /// <param name="objectIdOrName">Name of the object id or.</param>
        public async Task<ITenant> GetTenantAsync(object objectIdOrName)
        {
            await using var context = CreateMetadataContext();
            // Same key rules as GetTenant: unsupported key types return null.
            return (objectIdOrName switch
            {
                Guid objId => await context.GetTenantAsync(objId),
                string stringVal => await context.GetTenantByNameAsync(stringVal),
                _ => null
            });
        }

        /// <summary>
        /// Gets a list of translations.
        /// </summary>
        /// <param name="identifier">The identifier.</param>
        /// <returns></returns>
        public async Task<IEnumerable<ITranslation>> GetTranslationByLegacyIdentifierAsync(string identifier)
        {
            if (CurrentContext != null)
            {
                // Materialised before returning. No matching identifier gives an empty list, not
                // null.
                return await CurrentContext.Translations.AsNoTracking()
                                           .Where(p => p.LegacyIdentifier == identifier)
                                           .ToListAsync();
            }

            await using var context = CreateMetadataContext();
            return await context.Translations.AsNoTracking()
                                .Where(p => p.LegacyIdentifier == identifier)
                                .ToListAsync();
        }

        /// <summary>
        /// Gets a user mark.
        /// </summary>
        /// <param name="objectId">The object id.</param>
        /// <returns>IUserMark.</returns>
        public IUserMark GetUserMark(Guid objectId)
        {
            if (CurrentContext != null)
            {
                return CurrentContext.UserMarks.AsNoTracking().FirstOrDefault(p => p.ObjectId == objectId);
            }

            using (var context = CreateMetadataContext())
            {
                return context.UserMarks.AsNoTracking().FirstOrDefault(p => p.ObjectId == objectId);
            }
        }

        /// <summary>
        /// Gets a user mark.
        /// </summary>
        /// <param name="objectId">The object id.</param>
        /// <returns>IUserMark.</returns>
        public async Task<IUserMark> GetUserMarkAsync(Guid objectId)
        {
            if (CurrentContext != null)
            {
                return await CurrentContext.UserMarks.AsNoTracking().FirstOrDefaultAsync(p => p.ObjectId == objectId);
            }

            await using var context = CreateMetadataContext();
            return await context.UserMarks.AsNoTracking().FirstOrDefaultAsync(p => p.ObjectId == objectId);
        }

        /// <summary>
        /// Gets a user mark expression.
        /// </summary>
        /// <param name="objectId">The object id.</param>
        /// <returns>IUserMarkExpression.</returns>
        public IUserMarkExpression GetUserMarkExpression(Guid objectId)
        {
            if (CurrentContext != null)
            {
                // The navigations live on the concrete UserMarkExpression, hence the casts. The
                // title translations, the property group and its properties are all loaded in this
                // one untracked query, so the result is complete after the context is gone.
                return CurrentContext.UserMarkExpressions.AsNoTracking()
                                     .Include(i => (i as UserMarkExpression).TitleTranslationInstances)
                                     .Include(i => (i as UserMarkExpression).PropertyGroupInstance)
                                     .ThenInclude(ti => ti.PropertyInstances)
                                     .FirstOrDefault(p => p.ObjectId == objectId);
            }

            using (var context = CreateMetadataContext())
            {
                return context.UserMarkExpressions.AsNoTracking()
                              .Include(i => (i as UserMarkExpression).TitleTranslationInstances)
                              .Include(i => (i as UserMarkExpression).PropertyGroupInstance)
                              .ThenInclude(ti => ti.PropertyInstances)
                              .FirstOrDefault(p => p.ObjectId == objectId);
            }
        }

        /// <summary>
        /// Gets a user mark expression.
        /// </summary>
        /// <param name="objectId">The object id.</param>
        /// <returns>IUserMarkExpression.</returns>
        public async Task<IUserMarkExpression> GetUserMarkExpressionAsync(Guid objectId)
        {
            if (CurrentContext != null)
            {
                // Same eager loading as GetUserMarkExpression.
                return await CurrentContext.UserMarkExpressions.AsNoTracking()
                                           .Include(i => (i as UserMarkExpression).TitleTranslationInstances)
                                           .Include(i => (i as UserMarkExpression).PropertyGroupInstance)
                                           .ThenInclude(ti => ti.PropertyInstances)
                                           .FirstOrDefaultAsync(p => p.ObjectId == objectId);
            }

            await using var context = CreateMetadataContext();
            return await context.UserMarkExpressions.AsNoTracking()
                                .Include(i => (i as UserMarkExpression).TitleTranslationInstances)
                                .Include(i => (i as UserMarkExpression).PropertyGroupInstance)
                                .ThenInclude(ti => ti.PropertyInstances)
                                .FirstOrDefaultAsync(p => p.ObjectId == objectId);
        }

        /// <summary>
        /// Grants the access.
        /// </summary>
        /// <param name="trustee">The trustee.</param>
        /// <param name="referenceObjectId">The reference object id.</param>
        /// <param name="accessMode">The access mode.</param>
        public void GrantAccess(Guid trustee, Guid referenceObjectId, FacadeParameter accessMode)
        {
            if (CurrentContext != null)
            {
                CurrentContext.GrantAccess(trustee, referenceObjectId, accessMode);

                return;
            }

            using var context = CreateMetadataContext();
            context.GrantAccess(trustee, referenceObjectId, accessMode);
        }

        /// <summary>
        /// Grants the access.
        /// </summary>
        /// <param name="trustee">The trustee.</param>
        /// <param name="referenceObjectId">The reference object id.</param>
        /// <param name="accessMode">The access mode.</param>
        public async Task GrantAccessAsync(Guid trustee, Guid referenceObjectId, FacadeParameter accessMode)
        {
            if (CurrentContext != null)
            {
                await CurrentContext.GrantAccessAsync(trustee, referenceObjectId, accessMode);

                return;
            }

            await using var context = CreateMetadataContext();
            await context.GrantAccessAsync(trustee, referenceObjectId, accessMode);
        }

        /// <summary>
        /// Rolls back the current transaction.
        /// </summary>
        public async Task RollbackTransactionAsync()
        {
            // Rollback without a preceding Begin is rejected.
            if (CurrentContext == null) { throw new InvalidOperationException(@"There is no current context"); }

            try
            {
                // Rolls back only when a transaction is present. The finally block below clears
                // CurrentContext whether or not rollback succeeds.
                if (CurrentContext.Database.CurrentTransaction != null)
                {
                    await CurrentContext.Database.CurrentTransaction.RollbackAsync();
                }

                await CurrentContext.Database.CloseConnectionAsync();
                await CurrentContext.DisposeAsync();
            }
            finally
            {
                await CurrentContext.DisposeAsync();
                CurrentContext = null;
            }
        }

        /// <summary>
        /// Refreshes the properties.
        /// </summary>
        public void RefreshProperties()
        {
            using (var context = CreateMetadataContext())
            {
                // Replaces the cached instance properties. The cached InstanceId is kept and not
                // re-read.
                _instanceProperties = context.GetPropertyGroup(InstanceId);
            }
        }

        /// <summary>
        /// Refreshes the properties.
        /// </summary>
        public async Task RefreshPropertiesAsync()
        {
            await using var context = CreateMetadataContext();
            // Same as RefreshProperties: only the property cache is replaced.
            _instanceProperties = await context.GetPropertyGroupAsync(InstanceId);
        }

        /// <summary>
        /// Saves the specified element to the underlying data-store.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="element">The element to be saved.</param>
        public async Task SaveAsync<T>(T element, params object[] args)
        {
            if (CurrentContext != null)
            {
                await CurrentContext.SaveAsync(element, args);

                return;
            }

            await using var context = CreateMetadataContext();
            await context.SaveAsync(element, args);
        }

        /// <summary>
        /// This method saves the specified property value.
        /// </summary>
        /// <param name="propertyGroupId">The property group.</param>
        /// <param name="propertyName">The name of the property.</param>
        /// <param name="value">The value of the property.</param>
        /// <returns>The value of the property.</returns>
        public void SaveProperty(Guid propertyGroupId, string propertyName, object value)
        {
            // Runs on the thread pool and returns before the save finishes. It always uses its own
            // context, so it is not part of any open transaction, and errors are not reported to
            // the caller.
            _ = Task.Run(async () =>
                {
                    await using var context = CreateMetadataContext();
                    await context.SaveAsync(new DataProperty(propertyGroupId, propertyName, value));
                });
        }

        /// <summary>
        /// This method saves the specified property value.
        /// </summary>
        /// <param name="propertyGroupId">The property group.</param>
        /// <param name="propertyName">The name of the property.</param>
        /// <param name="value">The value of the property.</param>
        /// <returns>The value of the property.</returns>
        public async Task SavePropertyAsync(Guid propertyGroupId, string propertyName, object value)
        {
            // Unlike SaveProperty, this is awaited and joins the open transaction when there is
            // one.
            if (CurrentContext != null)
            {
                await CurrentContext.SaveAsync(new DataProperty(propertyGroupId, propertyName, value));

                return;
            }

            await using var context = CreateMetadataContext();
            await context.SaveAsync(new DataProperty(propertyGroupId, propertyName, value));
        }

        /// <summary>
        /// Sets the current security facade.
        /// </summary>
        public void SetSecurityFacade(ISecurityDataFacade securityFacade) => _securityDataFacade = securityFacade;

        /// <summary>
        /// Uses the read filter.
        /// </summary>
        /// <param name="userObjectid">The userObjectId</param>
        /// <param name="field">The field.</param>
        /// <returns>EntityReadPredicate.</returns>
        public bool UserCanReadField(Guid? userObjectid, IFieldDescriptor field) =>
            SecurityFacade.UserCanReadField(userObjectid ?? SecurityFacade.CurrentUser.ObjectId, field.ObjectId);

        /// <summary>
        /// Validates the element.
        /// </summary>
        /// <param name="element">The element.</param>
        /// <returns><c>true</c> if is valid; otherwise, <c>false</c>.</returns>
        public bool ValidateElement(IDataEntityBase element)
        {
            if (CurrentContext != null)
            {
                return CurrentContext.ValidateElement(element);
            }

            using (var context = CreateMetadataContext())
            {
                return context.ValidateElement(element);
            }
        }

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);

            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        protected virtual void Dispose(bool disposing)
        {
            // Repeated calls return at once, and so does the call DisposeAsync makes after
            // DisposeAsyncCore has set the flag.
            if (_isDisposed) { return; }

            if (disposing)
            {
                CurrentContext?.Dispose();
                CurrentContext = null;

                // Ending the scope also releases anything else resolved from it.
                _scope?.Dispose();
                _scope = null;
            }

            _isDisposed = true;
        }

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public async ValueTask DisposeAsync()
        {
            await DisposeAsyncCore();
            // DisposeAsyncCore has already released the context and the scope, so this call only
            // honours the dispose pattern.
            Dispose(false);

            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public async ValueTask DisposeAsyncCore()
        {
            // Shares the disposed flag with Dispose, so mixing the sync and async paths releases
            // resources only once.
            if (_isDisposed) { return; }

            if (CurrentContext != null)
            {
                await CurrentContext.DisposeAsync();
            }

            if (_scope != null)
            {
                await _scope.DisposeAsync();
            }

            _scope = null;
            _isDisposed = true;
        }
    }
}
