using HB = braraVio.Common.Data;
namespace braraVio.Metadata.Entity
{
    using global::System;
    using global::System.Collections.Generic;
    using global::System.Collections.ObjectModel;
    using global::System.Collections.Specialized;
    using global::System.ComponentModel.DataAnnotations.Schema;
    using global::System.Data;
    using global::System.Data.Common;
    using global::System.Data.Entity;
    using global::System.Data.SqlClient;
    using global::System.Linq;
    using global::System.Threading.Tasks;
    using global::Autofac;
    using global::Autofac.Core;
    using global::log4net;
    using global::TB.ComponentModel;
    using braraVio.Common.Cache;
    using braraVio.Common.ComponentModel;
    using braraVio.Common.Diagnostics;
    using braraVio.Data.Common;
    using braraVio.Data.Common.Entity;
    using braraVio.Data.Contracts;
    using braraVio.Data.Contracts.Collections;
    using braraVio.Data.Contracts.ComponentModel;
    using braraVio.Data.Contracts.Diagnostics;
    using braraVio.Data.Contracts.Entity;
    using braraVio.Data.Shared;
    using braraVio.Metadata.Contracts;
    using braraVio.Metadata.Contracts.ComponentModel;
    using braraVio.Metadata.LegacyContracts;
    using braraVio.Security.Contracts;
    using Globalization = global::System.Globalization;

    /// <summary>
    /// This type defines the publicly visible metadata attributes of the data structure
    /// </summary>
    [Table("TableDescriptors")]
    public partial class TableDescriptor : TitledEntity, ILegacyTableDescriptor
    {
        /// <summary>
        /// Intializes a new instance of TableDescriptor
        /// </summary>
        public TableDescriptor()
        {
        }

        /// <summary>
        /// Intializes a new instance of TableDescriptor
        /// </summary>
        /// <param name="tableObjectId">Specifies the object identifier field for the underlying store</param>
        public TableDescriptor(System.Guid tableObjectId) : this() {
            ObjectId = tableObjectId;
        }

        /// <summary>
        /// Intializes a new instance of TableDescriptor
        /// </summary>
        /// <param name="tableObjectId">Specifies the object identifier field for the underlying store</param>
        /// <param name="name">Specifies the name of the element</param>
        public TableDescriptor(System.Guid tableObjectId, string name) : this(tableObjectId) {
            Name = name;
        }

        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(TableDescriptor));

        private string _deletePermissionExpression;
        private IFieldDescriptors _fields;
        private string _filterExpression;
        private bool _includeNewTenants;
        private IIndexDescriptors _indexes;
        private MultiTenancyOptions _multiTenancyOptions;
        private string _readPermissionListExpression;
        private string _readUserListExpression;
        private string _sqlNameValue;
        private short? _scopeOfVisibilityValue;
        private int? _sqlUserMarksCookieValue;
        private ISumExpressions _sumExpressions;
        private IUserMarks _userMarks;
        private IUserMarkExpressions _userMarkExpressions;
        private string _writePermissionListExpression;
        private string _writeUserListExpression;
        private Guid? _createPermissionObjectId;
        private Guid? _deletePermissionObjectId;
        private Guid? _updatePermissionObjectId;
        private Guid? _readPermissionObjectId;

        private event EventHandler<EventArgs> _indexCollectionChanged;
        /// <summary>
        /// Represents an event raised when the Index collection changes
        /// </summary>
        public event EventHandler<EventArgs> IndexCollectionChanged {
            add { _indexCollectionChanged += value; }
            remove { _indexCollectionChanged -= value; }
        }

        private void OnIndexCollectionChanged(NotifyCollectionChangedEventArgs args) {
            IsModified = true;
            _indexCollectionChanged?.Invoke(this, args);
        }

        /// <summary>
        /// Gets or sets the permission required to delete a record.
        /// </summary>
        public string DeletePermissionExpression {
            get {
                return _deletePermissionExpression;
            }
            set {
                SetPropertyValue(ref _deletePermissionExpression, value, nameof(DeletePermissionExpression));
            }
        }

        /// <summary>
        /// Gets the display name of the element, which is the title if present and otherwise the name.
        /// </summary>
        [NotMapped]
        public string DisplayName {
            get { return Title ?? Name; }
        }

        /// <summary>
        /// The filter expression for this element
        /// </summary>
        public string FilterExpression {
            get {
                return _filterExpression;
            }
            set {
                SetPropertyValue(ref _filterExpression, value, nameof(FilterExpression));
            }
        }

        /// <summary>
        /// Not implemented
        /// </summary>
        [NotMapped]
        public Guid? GroupingFieldObjectId {
            get {
                throw new NotSupportedException();
            }
            set {
                throw new NotSupportedException();
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether new tenants are included
        /// </summary>
        public bool IncludeNewTenants {
            get {
                return _includeNewTenants;
            }
            set {
                SetPropertyValue(ref _includeNewTenants, value, nameof(IncludeNewTenants));
            }
        }

        [NotMapped]
        protected override ILog Logger {
            get {
                return _logger;
            }
        }

        /// <summary>
        /// Gets the number of rows in the underlying table
        /// which are marked for the current user.
        /// </summary>
        [NotMapped]
        public int MarkedRecordCount { get; }

        /// <summary>
        /// Gets or sets the multi-tenancy behavior of the element
        /// </summary>
        public MultiTenancyOptions MultiTenancyOptions {
            get {
                return _multiTenancyOptions;
            }
            set {
                SetPropertyValue(ref _multiTenancyOptions, value, nameof(MultiTenancyOptions));
            }
        }

        /// <summary>
        /// Gets or sets the name of the element
        /// </summary>
        public override string Name {
            get {
                return base.Name;
            }
            set {
                if (base.Name == value) {
                    return;
                }
                base.Name = value;
                if (string.IsNullOrEmpty(_sqlNameValue)) {
                    _sqlNameValue = value;
                }
                OnPropertyChanged("Name");
            }
        }

        /// <summary>
        /// Gets or sets the primary master of the element
        /// </summary>
        [NotMapped]
        public ITableDescriptor PrimaryMaster {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the expression to filter reads by user list
        /// </summary>
        public string ReadPermissionListExpression {
            get {
                return _readPermissionListExpression;
            }
            set {
                SetPropertyValue(ref _readPermissionListExpression, value, nameof(ReadPermissionListExpression));
            }
        }

        /// <summary>
        /// Gets or sets the expression to filter reads by user
        /// </summary>
        public string ReadUserListExpression {
            get {
                return _readUserListExpression;
            }
            set {
                SetPropertyValue(ref _readUserListExpression, value, nameof(ReadUserListExpression));
            }
        }

        /// <summary>
        /// Gets the Autofac scope associated with the context.
        /// </summary>
        protected override ILifetimeScope Scope {
            get {
                var contextSelf = (IContextBase)MetadataInstance;
                return contextSelf.Scope;
            }
        }

        /// <summary>
        /// Gets or sets the scope of visibility for the metadata element
        /// </summary>
        public ApplicationScope ScopeOfVisibility {
            get {
                if (!_scopeOfVisibilityValue.HasValue) {
                    return ApplicationScope.System | ApplicationScope.Instance;
                }
                return (ApplicationScope)_scopeOfVisibilityValue.Value;
            }
            set {
                ScopeOfVisibilityValue = (short)value;
            }
        }

        /// <summary>
        /// Gets or sets the scope of visibility for the metadata element
        /// </summary>
        public short? ScopeOfVisibilityValue {
            get {
                return _scopeOfVisibilityValue;
            }
            set {
                SetPropertyValue(ref _scopeOfVisibilityValue, value, nameof(ScopeOfVisibilityValue));
            }
        }

        /// <summary>
        /// Gets or sets the SqlName the metadata element
        /// </summary>
        [NotMapped]
        public string SqlName {
            get {
                if (!string.IsNullOrEmpty(_sqlNameValue)) {
                    return _sqlNameValue;
                }
                return Name;
            }
            set {
                SqlNameValue = value;
            }
        }

        /// <summary>
        /// Gets or sets the SqlNameValue of the metadata element
        /// This is the underlying value of SqlName which holds valid storage. It should only be called
        /// explicitly!
        /// </summary>
        [Column("SqlName")]     // overrides default column name
        internal string SqlNameValue {
            get {
                return _sqlNameValue ?? base.Name;
            }
            set {
                SetPropertyValue(ref _sqlNameValue, value, nameof(SqlName));
            }
        }

        /// <summary>
        /// Gets or sets the sql user mark cookie.
        /// </summary>
        /// <value>The sql user mark cookie.</value>
        [NotMapped]
        public int SqlUserMarksCookie {
            get {
                return _sqlUserMarksCookieValue ?? ObjectId.GetHashCode();
            }
            set {
                _sqlUserMarksCookieValue = value;
            }
        }

        /// <summary>
        /// Not implemented
        /// </summary>
        [NotMapped]
        public Guid? SubjectFieldObjectId {
            get {
                throw new NotSupportedException();
            }
            set {
                throw new NotSupportedException();
            }
        }

        /// <summary>
        /// Gets the number of rows in the underlying record which are not marked for the current user.
        /// </summary>
        [NotMapped]
        public int UnmarkedRecordCount { get; }

        /// <summary>
        /// Gets or sets the expression to filter writes by user list
        /// </summary>
        public string WritePermissionListExpression {
            get {
                return _writePermissionListExpression;
            }
            set {
                SetPropertyValue(ref _writePermissionListExpression, value, nameof(WritePermissionListExpression));
            }
        }

        /// <summary>
        /// Gets or sets the user for this element
        /// </summary>
        public string WriteUserListExpression {
            get {
                return _writeUserListExpression;
            }
            set {
                SetPropertyValue(ref _writeUserListExpression, value, nameof(WriteUserListExpression));
            }
        }

        /// <summary>
        /// Gets a value indicating whether the user can create records in the underlying
        /// association.
        /// </summary>
        public override bool CanCreate {
            get {
                return CurrentUser.IsAdministrator || base.CanCreate;
            }
        }

        /// <summary>
        /// Gets a value indicating whether the user can delete the referenced element
        /// </summary>
        public override bool CanDelete {
            get {
                return CurrentUser.IsAdministrator || base.CanDelete;
            }
        }

        /// <summary>
        /// Gets a value indicating whether the user can read the referenced element
        /// </summary>
        public override bool CanRead {
            get {
                return CurrentUser.IsAdministrator || base.CanRead;
            }
        }

        /// <summary>
        /// Gets a value indicating whether the user can update the referenced element
        /// </summary>
        public override bool CanUpdate {
            get {
                return CurrentUser.IsAdministrator || base.CanUpdate;
            }
        }

        /// <summary>
        /// Gets or sets the create permission object id.
        /// </summary>
        /// <value>
        /// The create permission object id.
        /// </value>
        public Guid? CreatePermissionObjectId {
            get {
                return _createPermissionObjectId;
            }
            set {
                SetPropertyValue(ref _createPermissionObjectId, value, nameof(CreatePermissionObjectId));
            }
        }

        /// <summary>
        /// Gets or sets the delete permission object id.
        /// </summary>
        /// <value>
        /// The delete permission object id.
        /// </value>
        public Guid? DeletePermissionObjectId {
            get {
                return _deletePermissionObjectId;
            }
            set {
                SetPropertyValue(ref _deletePermissionObjectId, value, nameof(DeletePermissionObjectId));
            }
        }

        /// <summary>
        /// Gets or sets the read permission object id.
        /// </summary>
        /// <value>The read permission object id.</value>
        public Guid? ReadPermissionObjectId {
            get {
                return _readPermissionObjectId;
            }
            set {
                SetPropertyValue(ref _readPermissionObjectId, value, nameof(ReadPermissionObjectId));
            }
        }

        /// <summary>
        /// Gets or sets the update permission object id.
        /// </summary>
        /// <value>The update permission object id.</value>
        public Guid? UpdatePermissionObjectId {
            get {
                return _updatePermissionObjectId;
            }
            set {
                SetPropertyValue(ref _updatePermissionObjectId, value, nameof(UpdatePermissionObjectId));
            }
        }

        /// <summary>
        /// Gets the list of child elements
        /// </summary>
        [NotMapped]
        public IFieldDescriptors Fields {
            get {
                if (_fields != null) {
                    return _fields;
                }
                if (FieldsCollection == null) {
                    FieldsCollection = new ObservableCollection<FieldDescriptor>();
                    ((ObservableCollection<FieldDescriptor>)FieldsCollection).CollectionChanged += (sender, args) => OnPropertyChanged("Fields");
                    using (var context = this.CreateSafeDataContext<DataContext>()) {
                        if (context!.Entry(this).State == EntityState.Detached) {
                            context.Entry(this).State = EntityState.Unchanged;
                        }
                        context.Entry(this).Collection(p => p.FieldsCollection).Load();
                    }
                }
                _fields = new FieldDescriptors(this, false);
                ((FieldDescriptors)_fields).SetMetadataInstance(MetadataInstance);
                try {
                    ((FieldDescriptors)_fields).AddRange(FieldsCollection);
                }
                catch (Exception ex) {
                    Logger.Error(ex, $"FAILED retrieving the Fields collection");
                }
                _fields.CollectionChanged += delegate (object sender, NotifyCollectionChangedEventArgs args) { IsModified = true; };
                return _fields;
            }
        }

        /// <summary>
        /// Gets the collection of descriptors for this element
        /// </summary>
        [NotMapped]
        public IEnumerable<IFieldDescriptor> FieldDescriptors {
            get {
                return Fields;
            }
        }

        /// <summary>
        /// Gets the collection of field descriptors
        /// </summary>
        public ICollection<FieldDescriptor> FieldsCollection {
            get;
            set;
        }

        /// <summary>
        /// Gets the list of all child elements
        /// </summary>
        [NotMapped]
        public IIndexDescriptors Indexes {
            get {
                if (_indexes != null) {
                    return _indexes;
                }
                if (IndexCollection == null) {
                    IndexCollection = new ObservableCollection<IndexDescriptor>();
                    ((ObservableCollection<IndexDescriptor>)IndexCollection).CollectionChanged += delegate (object sender, NotifyCollectionChangedEventArgs args) { OnIndexCollectionChanged(args); };
                    using (var context = this.CreateSafeDataContext<DataContext>()) {
                        if (context!.Entry(this).State == EntityState.Detached) {
                            context.Entry(this).State = EntityState.Unchanged;
                        }
                        context.Entry(this).Collection(p => p.IndexCollection).Load();
                    }
                }
                _indexes = new IndexCollection(this, IndexCollection);
                _indexes.CollectionChanged += delegate (object sender, NotifyCollectionChangedEventArgs args) { IsModified = true; };
                return _indexes;
            }
        }

        /// <summary>
        /// Gets the collection of index descriptors for this element
        /// </summary>
        public ICollection<IndexDescriptor> IndexCollection {
            get;
            set;
        }

        /// <summary>
        /// Gets the collection of index descriptors for this element
        /// </summary>
        public IEnumerable<IIndexDescriptor> IndexDescriptors {
            get {
                _ = Indexes;
                return IndexCollection;
            }
        }

        /// <summary>
        /// Not supported.
        /// </summary>
        /// <param name="element">Specifies the element to add</param>
        public void Add(IDataEntityBase element) {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Not supported.
        /// </summary>
        /// <param name="element">Specifies the element to remove</param>
        public void Remove(IDataEntityBase element) {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Gets the relations in which this table is the master
        /// </summary>
        public IEnumerable<IRelationDescriptor> DetailRelations {
            get {
                using (var context = this.CreateSafeDataContext<DataContext>()) {
                    return context.RelationDescriptors.Include(i => i.DetailIndexEntity)
                        .Include(i => i.DetailTableEntity)
                        .Include(i => i.MasterIndexEntity)
                        .Include(i => i.MasterTableEntity)
                        .Where(p => p.MasterTableObjectId == ObjectId)
                        .ToList();
                }
            }
        }

        /// <summary>
        /// Gets the relations in which this table is the detail
        /// </summary>
        public IEnumerable<IRelationDescriptor> MasterRelations {
            get {
                using (var context = this.CreateSafeDataContext<DataContext>()) {
                    return context.RelationDescriptors.Include(i => i.DetailIndexEntity)
                        .Include(i => i.DetailTableEntity)
                        .Include(i => i.MasterIndexEntity)
                        .Include(i => i.MasterTableEntity)
                        .Where(p => p.DetailTableObjectId == ObjectId)
                        .ToList();
                }
            }
        }

        /// <summary>
        /// Gets a list of permissions attached to the referenced tenant
        /// </summary>
        [NotMapped]
        public IEnumerable<IPermission2> Permissions {
            get {
                if (!LocalCache.IsRegistered(typeof(IEnumerable<IPermission2>))) {
                    RegisterPermissionsWithCache();
                }
                return LocalCache.Get<IEnumerable<IPermission2>>(ObjectId);
            }
        }

        /// <summary>
        /// Gets the collection of sum expressions for this element
        /// </summary>
        [NotMapped]
        public ISumExpressions SumExpressions {
            get {
                if (_sumExpressions != null) {
                    return _sumExpressions;
                }
                _sumExpressions = Scope.Resolve<ISumExpressions>(new TypedParameter(typeof(ITableDescriptor), this));
                ((SumExpressions)_sumExpressions).SetMetadataInstance(MetadataInstance);
                ((IDataCollection)_sumExpressions).Refresh(false);
                _sumExpressions.CollectionChanged += delegate { IsModified = true; };
                return _sumExpressions;
            }
        }

        /// <summary>
        /// Gets an enumeration of the tenants that have access to this instance.
        /// </summary>
        [NotMapped]
        public IEnumerable<ITenant> Tenants {
            get {
                if (!LocalCache.IsRegistered(typeof(IEnumerable<ITenant>))) {
                    RegisterTenantCollectionWithCache();
                }
                return LocalCache.Get<IEnumerable<ITenant>>(ObjectId);
            }
        }

        /// <summary>
        /// Represents the user marks associated with this structured data entity
        /// </summary>
        public IUserMarks UserMarks {
            get {
                if (_userMarks != null) {
                    return _userMarks;
                }
                _userMarks = new UserMarks(this, MetadataInstance);
                _userMarks.CollectionChanged += delegate { IsModified = true; };
                return _userMarks;
            }
        }

        /// <summary>
        /// Gets an enumeration of the users that have access to this instance.
        /// </summary>
        [NotMapped]
        public IEnumerable<IUser> Users { get; set; }

        /// <summary>
        /// Gets a collection of expressions that are used to determine marks for user account.
        /// </summary>
        [NotMapped]
        public IUserMarkExpressions UserMarkExpressions {
            get {
                if (_userMarkExpressions != null) {
                    return _userMarkExpressions;
                }
                _userMarkExpressions = Scope.Resolve<IUserMarkExpressions>(new TypedParameter(typeof(ITableDescriptor), this));
                _userMarkExpressions.CollectionChanged += delegate { IsModified = true; };
                return _userMarkExpressions;
            }
        }

        /// <summary>
        /// Represents the fields from which a user can read structured data
        /// </summary>
        [NotMapped]
        public IEnumerable<IFieldDescriptor> CanReadFromFields {
            get;
            set;
        }

        /// <summary>
        /// Represents the fields from which a user can write structured data
        /// </summary>
        [NotMapped]
        public IEnumerable<IFieldDescriptor> CanWriteToFields {
            get;
            set;
        }

        /// <summary>
        /// Adds the tenant to the collection
        /// </summary>
        /// <param name="tenant">Specifies the tenant to add</param>
        public void AddTenant(ITenant tenant) {
            Guard.ArgumentNotNull(tenant, "Tenant");
            LocalCache.RemoveByKey<IEnumerable<ITenant>>(ObjectId);
            using (var context = this.CreateSafeDataContext<DataContext>()) {
                if (context!.TenantReferences.FirstOrDefault(p => p.TenantObjectId == tenant.ObjectId && p.ReferenceObjectId == ObjectId) != null) {
                    throw new DuplicateEntryException(tenant.ObjectId);
                }
                var item = Scope.Resolve<TenantReference>(new NamedParameter("tenantObjectId", tenant.ObjectId), new NamedParameter("referenceObjectId", ObjectId));
                _ = context.TenantReferences.Add(item);
                _ = context.SaveChanges();
            }
        }

        /// <summary>
        /// Removes the tenant from the collection
        /// </summary>
        /// <param name="tenant">Specifies the tenant to remove</param>
        public void RemoveTenant(ITenant tenant) {
            Guard.ArgumentNotNull(tenant, "Tenant");
            LocalCache.RemoveByKey<IEnumerable<ITenant>>(ObjectId);
            using (var context = this.CreateSafeDataContext<DataContext>()) {
                var item = context!.TenantReferences.FirstOrDefault(p => p.TenantObjectId == tenant.ObjectId && p.ReferenceObjectId == ObjectId);
                if (item == null) {
                    return;
                }
                _ = context.TenantReferences.Remove(item);
                _ = context.SaveChanges();
            }
        }

        /// <summary>
        /// Adds a relation to the data store
        /// </summary>
        /// <param name="relation">Specifies the relationship to add</param>
        public void AddRelation(IRelationDescriptor relation) {
            using var context = this.CreateSafeDataContext<DataContext>();
            _ = context.RelationDescriptors.Add(Guard.ArgumentIsOfType<RelationDescriptor>(relation));
            _ = context.SaveChanges();
        }

        /// <summary>
        /// Clears the caches.
        /// </summary>
        public void ClearCaches() {
            if (LocalCache.IsRegistered(typeof(IEnumerable<ITenant>))) {
                LocalCache.RemoveByKey<IEnumerable<ITenant>>(ObjectId);
            }
            if (LocalCache.IsRegistered(typeof(IEnumerable<IPermission2>))) {
                LocalCache.RemoveByKey<IEnumerable<IPermission2>>(ObjectId);
            }
        }

        /// <summary>
        /// Creates an instance of a <see cref="DataContext"/>
        /// </summary>
        /// <returns>A data context of the requested type</returns>
        protected override TContext CreateDataContext<TContext>() {
            return Scope.Resolve<TContext>(new TypedParameter(typeof(string), ((IContextReference)MetadataInstance).ConnectionString));
        }

        /// <summary>
        /// Removes from datastore.
        /// </summary>
        /// <param name="context">The context.</param>
        public void RemoveFromDatastore(DataContext context) {
            _ = context.Database.ExecuteSqlCommand("Exec [org].[spDeleteTableDescriptor] @p0", ObjectId);
        }

        /// <summary>
        /// Removes from datastore asynchronous.
        /// </summary>
        /// <param name="context">The context.</param>
        public async Task RemoveFromDatastoreAsync(DataContext context) {
            _ = await context.Database.ExecuteSqlCommandAsync("Exec [org].[spDeleteTableDescriptor] @p0", ObjectId);
        }

        /// <summary>
        /// Saves the entity
        /// </summary>
        /// <param name="context">A <see cref="DbContext"/> option</param>
        public override void Save<TContext>(TContext context) {
            _logger.Debug($"Saving {ObjectId}|{Name} to data context");
            DataContext dataContext = Guard.ArgumentIsOfType<DataContext>(context);
            if (!CanUpdate) {
                throw new UnauthorizedAccessException(Data.Messages.Resources.Error_PermissionCantUpdate);
            }
            try {
                base.Save(context);
                (_fields as FieldDescriptors)?.Save(dataContext, false);
                (_indexes as IndexCollection)?.Save(dataContext);
                (_sumExpressions as SumExpressions)?.Save(dataContext);
                (_userMarks as UserMarks)?.Save(dataContext);
                (_userMarkExpressions as UserMarkExpressions)?.Save(dataContext);
                IsModified = false;
            }
            catch (Exception ex) {
                _logger.Error(ex, Data.Messages.Resources.Error_FailedSavingEntity);
                throw;
            }
        }

        /// <summary>
        /// Saves this entity to the context data store asyncronously.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <returns>Task.</returns>
        public override async Task SaveAsync<TContext>(TContext context) {
            if (!CanUpdate) {
                throw new UnauthorizedAccessException();
            }
            using var command = context.Database.Connection.CreateCommand();
            const string commandText = @"[org].[spInsertTableDescriptor]";

            command.CommandType = CommandType.StoredProcedure;
            command.CommandText = commandText;
            var uniqueIdParameter = new SqlParameter {
                ParameterName = "@uniqueId",
                SqlDbType = SqlDbType.Int,
                Direction = ParameterDirection.Output
            };
            command.Parameters.AddRange(new SqlParameter[] {
                new("@currentUser", CurrentUser.ObjectId),
                new("@objectId", ObjectId),
                new("@name", Name),
                new("@sqlName", (object)SqlNameValue ?? DBNull.Value),
                new("@multiTenancyOptions", _multiTenancyOptions),
                new("@includeNewTenants", _includeNewTenants),
                new("@staticTitle", (object)StaticTitle ?? DBNull.Value),
                new("@titleExpression", (object)TitleExpression ?? DBNull.Value),
                new("@titleObjectId", (object)TitleObjectId ?? DBNull.Value),
                new("@deletePermissionExpression", (object)_deletePermissionExpression ?? DBNull.Value),
                new("@filterExpression", (object)_filterExpression ?? DBNull.Value),
                new("@readPermissionListExpression", (object)_readPermissionListExpression ?? DBNull.Value),
                new("@readUserListExpression", (object)_readUserListExpression ?? DBNull.Value),
                new("@writePermissionListExpression", (object)_writePermissionListExpression ?? DBNull.Value),
                new("@writeUserListExpression", (object)_writeUserListExpression ?? DBNull.Value),
                new("@comment", (object)Comment ?? DBNull.Value),
                uniqueIdParameter
            });
            await SaveAsync(context, command, SaveAssociatedAsync, false);
            UniqueId = uniqueIdParameter.Value?.To<int>() ?? 0;
        }

        /// <summary>
        /// Saves the entity relationships
        /// </summary>
        /// <param name="context">A <see cref="DbContext"/> option</param>
        protected override async Task SaveAssociatedAsync<TContext>(TContext context) {
            if (TitleTranslations.Any()) {
                await base.SaveAssociatedAsync(Guard.ArgumentIsOfType<DataContext>(context));
            }
            if (_fields != null) {
                await ((IDataCollection)_fields).SaveAsync(context);
            }
            DataContext dataContext = Guard.ArgumentIsOfType<DataContext>(context);
            (_indexes as IndexCollection)?.Save(dataContext);
            (_sumExpressions as SumExpressions)?.Save(dataContext);
            (_userMarks as UserMarks)?.Save(dataContext);
            (_userMarkExpressions as UserMarkExpressions)?.Save(dataContext);
        }

        private readonly string _accessorCacheKey = $"{"TableDescriptorAccessors".GetHashCode()}";

        /// <summary>
        /// Registers the accessors with cache.
        /// </summary>
        /// <param name="localCache">The local cache.</param>
        protected override void RegisterAccessorsWithCache(IBraraVioCache localCache) {
            ICacheDescriptor descriptor = Scope.Resolve<ICacheDescriptor>(new TypedParameter(typeof(Type), typeof(IEnumerable<IAccessVector>)));
            descriptor.Creator = key => {
                Guid rowId = Guid.Empty;
                if (key is string) {
                    rowId = Guid.Parse(key.ToString());
                }
                else if (key is Guid) {
                    rowId = (Guid)key;
                }
                if (rowId == Guid.Empty) {
                    throw new ArgumentException("An empty Guid is NOT a valid key");
                }
                using (var context = this.CreateSafeDataContext<DataContext>()) {
                    var result = context.AccessVectors.Where(p => p.ReferenceObjectId == rowId).ToList().AsEnumerable();
                    localCache.Put<IEnumerable<IAccessVector>>(result, rowId);
                    return result;
                }
            };
            descriptor.Lifetime = TimeSpan.FromSeconds(((ISharedMetadataContext)MetadataInstance).CacheExpiration);
            descriptor.KeyFormatter = key => { return $"{_accessorCacheKey}_{key}"; };
            localCache.RegisterCache<IEnumerable<IAccessVector>>(descriptor);
        }

        /// <summary>
        /// Returns a string that represents the current object.
        /// </summary>
        /// <returns>System.String.</returns>
        public override string ToString() {
            return $"{GetType().Name}: {ObjectId} [{Name}|tenancy={MultiTenancyOptions}]";
        }

        /// <summary>
        /// Releases the unmanaged resources used by this instance and optionally releases the managed resources.
        /// </summary>
        /// <param name="disposing">TRUE to release both managed and unmanaged resources; FALSE to release only unmanaged resources.</param>
        protected override void Dispose(bool disposing) {
            if (IsDisposed) {
                return;
            }
            _fields?.Clear();
            _indexes?.Clear();
            _sumExpressions?.Clear();
            _userMarks?.Clear();
            base.Dispose(disposing);
        }

        #region Interfaces
        void IPermissionAccess.ClearAllAccess() {
            base.ClearAllAccess();
        }

        Type IPermissionAccess.GetType() {
            return base.GetType();
        }
        #endregion

        private void RegisterPermissionsWithCache() {
            ICacheDescriptor descriptor = Scope.Resolve<ICacheDescriptor>(new TypedParameter(typeof(Type), typeof(IEnumerable<IPermission2>)));
            descriptor.Creator = key => {
                Guid rowId = Guid.Empty;
                if (key is string) {
                    rowId = Guid.Parse(key.ToString());
                }
                else if (key is Guid) {
                    rowId = (Guid)key;
                }
                if (rowId == Guid.Empty) {
                    throw new ArgumentException("An empty Guid is NOT a valid key");
                }
                Logger.Debug("Looking up accessors for TableDescriptor {0} for caching.", rowId);
                IEnumerable<IPermission> result;
                using (var context = this.CreateSafeDataContext<DataContext>()) {
                    // find all of the permission vectors the owner has access to and join them with the permissions in the cached permission framework collection
                    result = context.AccessVectors.Where(p => p.ReferenceObjectId == rowId).ToList().Join(ComponentFactory.GetService<ISecurityContext>().Permissions, o => o.OwnerObjectId, i => i.ObjectId, (accessor, perm) => perm).AsEnumerable();
                }
                LocalCache.Put(result, rowId);
                Logger.Debug("Added permissions for TableDescriptor with GUID {0} to the cache.", rowId);
                return result;
            };
            descriptor.Lifetime = TimeSpan.FromSeconds(((ISharedMetadataContext)MetadataInstance).CacheExpiration);
            descriptor.KeyFormatter = key => { return $"{_accessorCacheKey}_{key}_Permissions"; };
            LocalCache.RegisterCache<IEnumerable<IPermission2>>(descriptor);
        }

        private void RegisterTenantCollectionWithCache() {
            ICacheDescriptor descriptor = Scope.Resolve<ICacheDescriptor>(new TypedParameter(typeof(Type), typeof(IEnumerable<ITenant>)));
            descriptor.Creator = key => {
                Guid rowId = Guid.Empty;
                if (key is string) {
                    rowId = Guid.Parse(key.ToString());
                }
                else if (key is Guid) {
                    rowId = (Guid)key;
                }
                if (rowId == Guid.Empty) {
                    throw new ArgumentException("An empty Guid is NOT a valid key");
                }
                Logger.Debug("Looking up accessors for User {0} for caching.", rowId);
                IList<Tenant> result;
                using (var context = this.CreateSafeDataContext<DataContext>()) {
                    result = context.TenantReferences.Where(p => p.ReferenceObjectId == rowId).Include(i => i.TenantEntity).Select(s => s.TenantEntity).ToList();
                    if (!result.Any() && PolicyRestrictionLevel == PolicyRestrictionLevel.None && MultiTenancyOptions == MultiTenancyOptions.OptIn) {
                        result = context.Tenants.ToList();
                    }
                }
                LocalCache.Put(result.Cast<ITenant>(), rowId);
                Logger.Debug("Added accessors for TableDescriptor with GUID {0} to the cache.", rowId);
                return result;
            };
            descriptor.Lifetime = TimeSpan.FromSeconds(((ISharedMetadataContext)MetadataInstance).CacheExpiration);
            descriptor.KeyFormatter = key => { return $"{_accessorCacheKey}_{key}"; };
            LocalCache.RegisterCache<IEnumerable<ITenant>>(descriptor);
        }
    }
}
