using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Linq;
using System.Linq.Expressions;
using System.Threading.Tasks;

using Autofac;

using log4net;

using Newtonsoft.Json;

using braraVio.Common.Cache;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Messages;
using braraVio.Metadata.Contracts;

namespace braraVio.Metadata.Entity
{
    /// <summary>FieldDescriptor Entity-Class (table [org].[FieldDescriptors])</summary>
    [Table("FieldDescriptors")]
    public class FieldDescriptor : EntityWithProperties, IFieldDescriptor, IPermissionAccess
    {
        private static readonly ILog _logger = typeof(FieldDescriptor).Logger();

        #region Serialized Properties

        private string _comment;
        private string _defaultValueExpression;
        private bool _isDocument;
        private bool _isNoInput;
        private bool _isNoUpdate;
        private Guid? _lookupObjectId;
        private string _saveCheckErrorMessageExpression;
        private string _saveCheckExpression;
        private string _saveValueExpression;
        private short? _scopeOfVisibilityValue;
        private int? _stringLength;
        private string _sqlName;

        #endregion Serialized Properties

        #region Persisted Properties

        private int _position;
        private PersistedVariable _lookupValuesInstance;

        #endregion Persisted Properties

        /// <summary>Optional comment (description etc.) of the object-instance</summary>
        public string Comment { get => _comment; set => SetPropertyValue(ref _comment, value); }

        /// <summary>An optional expression in Ice language, that returns a default value for the property at creation time</summary>
        public string DefaultValueExpression { get => _defaultValueExpression; set => SetPropertyValue(ref _defaultValueExpression, value); }

        /// <summary>Whether or not this FieldDescriptor has LookupValues</summary>
        public bool HasLookupValues => _lookupObjectId.HasValue && _lookupObjectId.Value != Guid.Empty;

        /// <summary>Whether or not this FieldDescriptor refers to a document</summary>
        public bool IsDocument { get => _isDocument; set => SetPropertyValue(ref _isDocument, value); }

        /// <summary>
        /// Whether or not this field can be set on external input/view as part of EntityViews
        /// </summary>
        public bool IsNoInput { get => _isNoInput; set => SetPropertyValue(ref _isNoInput, value); }

        /// <summary>
        /// Whether or not this field can be updated on external input/view as part of EntityViews
        /// </summary>
        public bool IsNoUpdate { get => _isNoUpdate; set => SetPropertyValue(ref _isNoUpdate, value); }

        /// <summary>Logger (from log4net) to receive diagnostic and internal messages</summary>
        protected override ILog Logger { get { return _logger; } }

        /// <summary>If not NULL, this is the ID of the LookupValues Variable</summary>
        public Guid? LookupObjectId
        {
            get => _lookupObjectId;

            set
            {
                SetPropertyValue(ref _lookupObjectId, value);

                // Drop the cached lookup variable so the next read of LookupValues loads the
                // variable for the new id instead of returning the one for the old id.
                _lookupValuesInstance = null;

                OnPropertyChanged(nameof(HasLookupValues));
                OnPropertyChanged(nameof(LookupValues));
            }
        }

        /// <summary>Identifies the variable structure to use for the lookup list of this field</summary>
        [NotMapped]
        public IPersistedVariable LookupValues
        {
            get
            {
                // A null id means the field has no lookup list, so nothing is loaded. An id of
                // Guid.Empty still gets past this check and is looked up, even though
                // HasLookupValues reports false for it.
                if (!_lookupObjectId.HasValue)
                {
                    return null;
                }

                // The variable is loaded only once per id. It stays cached until LookupObjectId or
                // LookupValuesInstance is assigned again.
                if (_lookupValuesInstance != null)
                {
                    return _lookupValuesInstance;
                }

                // The lookup uses a short-lived context of its own, so the returned variable is no
                // longer tracked by any context after this block. Find returns null when no row
                // has this id.
                using (DataContext context = CreateSafeDataContext<DataContext>())
                {
                    _lookupValuesInstance = context.PersistedVariables.Find(_lookupObjectId);
                }

                return _lookupValuesInstance;
            }

            set
            {
                // Only PersistedVariable instances are accepted, because the value is stored
                // through the typed navigation property. Assigning null clears the navigation but
                // leaves LookupObjectId unchanged.
                LookupValuesInstance = value == null ? null : Guard.ArgumentIsOfType<PersistedVariable>(value);
            }
        }

        /// <summary> Navigation for the LookupValues Variable</summary>
        [ForeignKey("LookupObjectId")]
        public PersistedVariable LookupValuesInstance
        {
            get => _lookupValuesInstance;

            set
            {
                SetPropertyValue(ref _lookupValuesInstance, value);

                if (value != null)
                {
                    SetPropertyValue(ref _lookupObjectId, (Guid?)value.ObjectId, nameof(LookupObjectId));
                    OnPropertyChanged(nameof(HasLookupValues));
                }

                // Raise the event for LookupValues as well, since that property reads the same
                // backing field.
                OnPropertyChanged(nameof(LookupValues));
            }
        }

        /// <summary>The Position/Order of the Field (starting from 0)</summary>
        [Column(nameof(Position))]
        public int Position { get => _position; set => SetPropertyValue(ref _position, value); }

        /// <summary>An expression that returns an error message-text to be displayed on validation error</summary>
        public string SaveCheckErrorMessageExpression { get => _saveCheckErrorMessageExpression; set => SetPropertyValue(ref _saveCheckErrorMessageExpression, value); }

        /// <summary>An optional expression that returns a boolean or string. Failed checks prevent the row from being saved - Return true if save is allowed</summary>
        public string SaveCheckExpression { get => _saveCheckExpression; set => SetPropertyValue(ref _saveCheckExpression, value); }

        /// <summary>An optional expression that returns a value to be saved for the property - executed on every save before SaveCheck</summary>
        public string SaveValueExpression { get => _saveValueExpression; set => SetPropertyValue(ref _saveValueExpression, value); }

        /// <summary>Get the DependencyInjection-Scope in effect for this instance</summary>
        [NotMapped]
        protected override ILifetimeScope Scope => MetadataInstance.Scope;

        /// <summary>Which scopes this FieldDescriptor is visible to</summary>
        [NotMapped]
        public ApplicationScope ScopeOfVisibility
        {
            // A null stored value means the field is visible to Server, Client and Public
            // together. The setter always stores an explicit value, even when it equals that
            // combined default.
            get => _scopeOfVisibilityValue.HasValue ? (ApplicationScope)_scopeOfVisibilityValue.Value : ApplicationScope.Server | ApplicationScope.Client | ApplicationScope.Public; set => ScopeOfVisibilityValue = (short)value;
        }

        /// <summary>ApplicationScope value used for storage</summary>
        [Column("ApplicationScope")]
        public short? ScopeOfVisibilityValue
        {
            get => _scopeOfVisibilityValue;
            set => SetPropertyValue(ref _scopeOfVisibilityValue, value);
        }

        /// <summary>The maximum length of a string value</summary>
        public int? StringLength { get => _stringLength; set => SetPropertyValue(ref _stringLength, value); }

        /// <summary>Column name for this property</summary>
        public string SqlName { get => _sqlName; set => SetPropertyValue(ref _sqlName, value); }

        /// <summary>The related TableDescriptor (Navigation)</summary>
        [NotMapped]
        public ITableDescriptor Table
        {
            get
            {
                // The parent table is loaded lazily in a separate context and kept afterwards. A
                // missing row returns null, and the load is then tried again on the next read.
                if (TableEntity == null)
                {
                    using (DataContext context = CreateSafeDataContext<DataContext>())
                    {
                        TableEntity = context.TableDescriptors.FirstOrDefault(p => p.ObjectId == TableObjectId);
                    }
                }

                return TableEntity;
            }

            set
            {
                // The null check runs before ObjectId is read from the value. A table descriptor
                // that is not a TableDescriptor fails the cast.
                TableEntity = (TableDescriptor)Guard.ArgumentNotNull(value, nameof(TableDescriptor));
                TableObjectId = value.ObjectId;
            }
        }

        /// <summary>Type-Specific Navigation for TableDescriptor</summary>
        [ForeignKey(nameof(TableObjectId))]
        public TableDescriptor TableEntity { get; set; }

        /// <summary>The ObjectId of the parent TableDescriptor</summary>
        public Guid TableObjectId { get; set; }

        /// <summary>Get the ValueType for this FieldDescriptor</summary>
        [NotMapped]
        /// <summary>
        /// True for a document field or one of document type.
        /// </summary>
        public bool IsStructuredData => IsDocument || ValueType == PropertyType.Document;

        public PropertyType ValueType
        {
            // The enum is persisted as a short in the ValueType column through ValueTypeField.
            get => (PropertyType)ValueTypeField;
            set => ValueTypeField = (short)value;
        }

        /// <summary>Get the ValueType-Column for this FieldDescriptor</summary>
        [Column(nameof(ValueType))]
        internal short ValueTypeField { get; set; }

        #region Access-Restrictions

        /// <summary>The ObjectId of the Read Permission-Entry (Navigation)</summary>
        [JsonIgnore]
        public Guid? ReadPermissionObjectId
        {
            get => _readPermissionObjectId;
            set => SetPropertyValue(ref _readPermissionObjectId, value);
        }

        /// <summary>
        /// Explicit interface implementations forward to the base class, so IPermissionAccess
        /// callers get the same behaviour as direct callers.
        /// </summary>
        void IPermissionAccess.ClearAllAccess()
        {
            base.ClearAllAccess();
        }

        Type IPermissionAccess.GetType()
        {
            return base.GetType();
        }

        /// <summary>The ObjectId of the Update Permission-Entry (Navigation)</summary>
        [JsonIgnore]
        public Guid? UpdatePermissionObjectId
        {
            get => _updatePermissionObjectId;
            set => SetPropertyValue(ref _updatePermissionObjectId, value);
        }

        private Guid? _updatePermissionObjectId, _readPermissionObjectId;

        #endregion Access-Restrictions

        #region DataEntity-Overrides/Implementations

        /// <summary>Create a new <see cref="DataContext"/></summary>
        /// <returns>A new instance of a <see cref="DataContext"/></returns>
        protected override TContext CreateDataContext<TContext>()
        {
            // The metadata connection string is handed to the container as a typed string
            // parameter, so every context created here targets the metadata database.
            return Scope.Resolve<TContext>(new TypedParameter(typeof(string), MetadataInstance.ConnectionString));
        }

        /// <summary>Registers an access caches</summary>
        /// <param name="cache">The cache to register with the caching subsystem</param>
        protected override void RegisterAccessorsWithCache(IBraraVioCache cache)
        {
            // The cache is keyed by the record's ObjectId and holds the access vectors that
            // reference that record.
            var descriptor = Scope.Resolve<ICacheDescriptor>(new TypedParameter(typeof(Type), typeof(IEnumerable<IAccessVector>)));

            descriptor.Creator = key =>
            {
                // Only string and Guid keys are understood. Any other key type leaves the id empty
                // and is rejected below. A string that is not a Guid makes Guid.Parse throw a
                // FormatException.
                Guid objectId = Guid.Empty;

                if (key is string)
                {
                    objectId = Guid.Parse(key.ToString());
                }
                else if (key is Guid guid)
                {
                    objectId = guid;
                }

                if (objectId == Guid.Empty)
                {
                    throw new ArgumentException("An empty Guid is NOT a valid key");
                }

                using (DataContext context = CreateSafeDataContext<DataContext>())
                {
                    // ToList materializes the rows before the context is disposed. Without it,
                    // enumerating the result later would query through a disposed context.
                    IEnumerable<AccessVector> result =
                        context.AccessVectors.Where(p => p.ReferenceObjectId == objectId)
                            .ToList()
                            .AsEnumerable();

                    // The result is stored in the cache explicitly under the parsed Guid, so
                    // string and Guid keys share one entry.
                    cache.Put<IEnumerable<IAccessVector>>(result, objectId);

                    return result;
                }
            };

            // CacheExpiration is read as seconds: a value of 300 keeps the entries for five
            // minutes.
            descriptor.Lifetime = TimeSpan.FromSeconds(ComponentFactory.GetService<IMetadataContext>().CacheExpiration);

            cache.RegisterCache<IEnumerable<IAccessVector>>(descriptor);
        }

        /// <summary>Removes the Entity asynchronously from the Database</summary>
        ///
        /// <returns>Task</returns>
        public async Task RemoveAsync<TContext>(TContext context)
        {
            var dataContext = Guard.ArgumentIsOfType<DataContext>(context);

            // This method owns the connection and the transaction only when the connection was
            // closed on entry. Otherwise it joins whatever transaction the caller already has
            // open.
            var closeOnExit = dataContext.Database.Connection.State != ConnectionState.Open;

            using (DbCommand command = dataContext.Database.Connection.CreateCommand())
            {
                command.CommandType = CommandType.Text;
                command.CommandText = "DELETE FROM [org].[FieldDescriptors] WHERE [ObjectId] = @p1";

                command.Parameters.Add(new SqlParameter("@p1", ObjectId));

                try
                {
                    if (closeOnExit)
                    {
                        await dataContext.Database.Connection.OpenAsync();
                        dataContext.Database.BeginTransaction();
                    }

                    // This is null when the caller opened the connection without a transaction;
                    // the delete then runs on its own.
                    command.Transaction = dataContext.Database.CurrentTransaction?.UnderlyingTransaction;

                    await command.ExecuteNonQueryAsync();

                    if (closeOnExit)
                    {
                        // Commit only the transaction this method began. A caller's transaction is
                        // left for the caller to commit.
                        command.Transaction?.Commit();
                    }

                    // Mutables
                    IsModified = false;

                    // Clearing the modified flag and resetting UniqueId to 0 leaves the in-memory
                    // instance in the same state as one that has never been stored.
                    UniqueId = 0;
                }
                catch (Exception e)
                {
                    _logger.Error(e, $"FAILED saving FieldDescriptor '{ObjectId}|{Name}'");

                    // This rolls back whatever transaction the command enlisted in, including one
                    // started by the caller.
                    command.Transaction?.Rollback();

                    throw;
                }
                finally
                {
                    if (closeOnExit)
                    {
                        // Close the connection only if it was closed on entry, so a caller's open
                        // connection stays usable.
                        command.Connection.Close();
                    }
                }
            }
        }

        /// <summary>
        /// Persist changes or new instances
        /// </summary>
        /// <param name="context">The current context creating this instance</param>
        public override void Save<TContext>(TContext context)
        {
            // The permission check comes first, so a user without update rights gets an access
            // error even when the data is also invalid.
            if (!CanUpdate)
            {
                throw new UnauthorizedAccessException(Resources.Error_PermissionCantUpdate);
            }

            // A field cannot be stored without its parent table, so an unset TableObjectId is
            // rejected before anything reaches the database.
            if (TableObjectId == Guid.Empty)
            {
                throw new EntityValidationException(string.Format(Resources.ValidationError_RelationNotSet, "Parent Table"));
            }

            base.Save(context);

            // The flag is cleared only after base.Save returns. If that save throws, the instance
            // still counts as modified.
            IsModified = false;
        }

        /// <summary>
        /// Persist changes or new instances
        /// </summary>
        /// <param name="context">The current context creating this instance</param>
        public override async Task SaveAsync<TContext>(TContext context)
        {
            var dataContext = Guard.ArgumentIsOfType<DataContext>(context);

            using (DbCommand command = dataContext.Database.Connection.CreateCommand())
            {
                command.CommandType = CommandType.StoredProcedure;
                // Inserts are done through the stored procedure instead of the Entity Framework
                // change tracker. The procedure is given the current user's id.
                command.CommandText = "[org].[spInsertFieldDescriptor]";

                command.Parameters.Add(new SqlParameter("@currentUser", CurrentUser.ObjectId));

                command.Parameters.Add(new SqlParameter("@objectId", ObjectId));
                command.Parameters.Add(new SqlParameter("@name", Name));
                command.Parameters.Add(new SqlParameter("@sqlName", (object)_sqlName ?? DBNull.Value));
                command.Parameters.Add(new SqlParameter("@tableObjectId", TableObjectId));

                command.Parameters.Add(new SqlParameter("@lookupObjectId", (object)_lookupObjectId ?? DBNull.Value));

                command.Parameters.Add(new SqlParameter("@comment", (object)_comment ?? DBNull.Value));
                command.Parameters.Add(new SqlParameter("@isDocument", _isDocument));
                command.Parameters.Add(new SqlParameter("@defaultValueExpression", (object)_defaultValueExpression ?? DBNull.Value));
                command.Parameters.Add(new SqlParameter("@saveCheckErrorMessageExpression", (object)_saveCheckErrorMessageExpression ?? DBNull.Value));
                command.Parameters.Add(new SqlParameter("@saveCheckExpression", (object)_saveCheckExpression ?? DBNull.Value));
                command.Parameters.Add(new SqlParameter("@saveValueExpression", (object)_saveValueExpression ?? DBNull.Value));
                command.Parameters.Add(new SqlParameter("@stringLength", (object)_stringLength ?? DBNull.Value));
                command.Parameters.Add(new SqlParameter("@valueType", ValueTypeField));
                command.Parameters.Add(new SqlParameter("@isNoInput", _isNoInput));
                command.Parameters.Add(new SqlParameter("@isNoUpdate", _isNoUpdate));

                command.Parameters.Add(new SqlParameter("@position", _position));

                // This parameter is declared as BigInt although the property is stored as a short.
                command.Parameters.Add(new SqlParameter("@applicationScope", SqlDbType.BigInt) { Value = (object)_scopeOfVisibilityValue ?? DBNull.Value });
                // The procedure returns the generated UniqueId through this output parameter.
                command.Parameters.Add(new SqlParameter("@uniqueId", SqlDbType.Int) { Direction = ParameterDirection.Output });

                // Associated data is saved through SaveAssociatedAsync. No transaction is opened
                // here.
                await SaveAsync(context, command, SaveAssociatedAsync, mustCommit: false);
            }
        }

        #endregion DataEntity-Overrides/Implementations

        /// <summary>Simple Rendering of the FieldDescriptor-Instance</summary>
        /// <returns>Descriptive string</returns>
        public override string ToString()
        {
            // The output looks like "FieldDescriptor: Amount@3|" followed by the ObjectId in upper
            // case.
            return $"{GetType().Name}: {Name}@{Position}|{ObjectId.ToString().ToUpperInvariant()}";
        }

        #region Constructors

        /// <summary>Instantiate a new instance</summary>
        public FieldDescriptor()
        {
        }

        /// <summary>Constructor</summary>
        /// <param name="objectId">Primary Key</param>
        /// <param name="tableObjectId">Parent Object-Id</param>
        /// <param name="name">Name property</param>
        /// <param name="sqlName">Column name for this property</param>
        /// <param name="valueType">Value Type</param>
        public FieldDescriptor(Guid objectId, Guid tableObjectId, string name, string sqlName, PropertyType valueType)
        {
            ObjectId = objectId;
            Name = name;

            TableObjectId = tableObjectId;
            SqlName = sqlName;
            // Setting ValueType also writes ValueTypeField, which is the column that is stored.
            ValueType = valueType;
        }

        #endregion Constructors
    }
}
