using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using Newtonsoft.Json;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Metadata.Contracts;

namespace braraVio.Metadata.Shared {
    /// <summary>
    /// Represents a table within a database.
    /// </summary>
    public class TableDescriptor : BaseWithTitle, ITableDescriptor {

        #region constructors and destructors

        /// <summary>
        /// Creates the metadata for an empty table. 
        /// </summary>
        public TableDescriptor() : this(Guid.NewGuid()) { }

        /// <summary>
        /// Crates the metadata for an existing table
        /// </summary>
        public TableDescriptor(Guid objectId) : base(objectId) { }

        /// <summary>
        /// Creates the metadata for an empty table. 
        /// </summary>
        public TableDescriptor(Guid objectId, string name) : base(objectId) {
            // Only Name is set here. Title, SqlName and the collections stay unset until they are
            // assigned or first read.
            Name = name;
        }

        #endregion

        #region private fields

        private ISharedMetadataFacade _dataFacade;
        private string _deletePermissionExpression;
        private ICollection<FieldDescriptor> _fieldDescriptorInstances;
        private string _filterExpression;
        private bool _includeNewTenants;
        private MultiTenancyOptions _multiTenancyOptions;
        private string _readPermissionListExpression;
        private string _readUserListExpression;
        private string _sqlName;
        private string _writePermissionListExpression;
        private string _writeUserListExpression;
        private ICollection<IndexDescriptor> _indexDescriptorInstances;
        private ICollection<RelationDescriptor> _detailRelationDescriptorInstances;
        private ICollection<RelationDescriptor> _masterRelationDescriptorInstances;
        private Guid? _createPermissionObjectId;
        private Guid? _deletePermissionObjectId;
        private Guid? _readPermissionObjectId;
        private Guid? _updatePermissionObjectId;
        private Guid? _groupingFieldObjectId;
        private Guid? _subjectFieldObjectId;

        #endregion

        #region public properties

        /// <summary>
        ///     <para>Gets a value indicating whether the associated ObjectId is referenced or owned by the client.</para>
        /// </summary>
        /// <value>
        ///     <para>
        ///         <see langword="true" />
        ///     </para>
        ///     <para>
        ///         Because a custom DataNode authorizes access with regard to permissions, there is no need to distinguish
        ///         CanRead, CanWrite, CanCreate, or CanDelete.
        ///     </para>
        ///     <para>Instead, CheckPermission is implemented in DataNode.</para>
        /// </value>
        public bool CanCreate { get; } = true;

        /// <summary>
        ///     <para>Gets a value indicating whether the associated ObjectId is referenced or owned by the client.</para>
        /// </summary>
        /// <value>
        ///     <para>
        ///         <see langword="true" />
        ///     </para>
        ///     <para>
        ///         Because a custom DataNode authorizes access with regard to permissions, there is no need to distinguish
        ///         CanRead, CanWrite, CanCreate, or CanDelete.
        ///     </para>
        ///     <para>Instead, CheckPermission is implemented in DataNode.</para>
        /// </value>
        public bool CanDelete { get; } = true;

        /// <summary>
        ///     <para>Gets a value indicating whether the associated ObjectId is referenced or owned by the client.</para>
        /// </summary>
        /// <value>
        ///     <para>
        ///         <see langword="true" />
        ///     </para>
        ///     <para>
        ///         Because a custom DataNode authorizes access with regard to permissions, there is no need to distinguish
        ///         CanRead, CanWrite, CanCreate, or CanDelete.
        ///     </para>
        ///     <para>Instead, CheckPermission is implemented in DataNode.</para>
        /// </value>
        public bool CanRead { get; } = true;

        /// <summary>
        ///     <para>Gets a value indicating whether the associated ObjectId is referenced or owned by the client.</para>
        /// </summary>
        /// <value>
        ///     <para>
        ///         <see langword="true" />
        ///     </para>
        ///     <para>
        ///         Because a custom DataNode authorizes access with regard to permissions, there is no need to distinguish
        ///         CanRead, CanWrite, CanCreate, or CanDelete.
        ///     </para>
        ///     <para>Instead, CheckPermission is implemented in DataNode.</para>
        /// </value>
        public bool CanUpdate { get; } = true;

        /// <summary>
        ///     Gets or sets the permission to delete a row within this table.
        /// </summary>
        public string DeletePermissionExpression {
            get => _deletePermissionExpression;
            set => SetPropertyValue(ref _deletePermissionExpression, value, nameof(DeletePermissionExpression));
        }

        /// <summary>
        ///     Gets a list of relations to tables that reference this table.
        /// </summary>
        [JsonIgnore]
        public IEnumerable<IRelationDescriptor> DetailRelations => DetailRelationDescriptorInstances;

        /// <summary>
        ///     Gets or sets the relations defining tables, which reference this table.
        /// </summary>
        [JsonIgnore]
        public ICollection<RelationDescriptor> DetailRelationDescriptorInstances {
            // A plain HashSet raises no change events. The Add*RelationDescriptor methods
            // therefore set IsModified themselves, while direct adds to this collection do not.
            get => _detailRelationDescriptorInstances ?? (_detailRelationDescriptorInstances = new HashSet<RelationDescriptor>());
            set {
                // The old collection is cleared before it is replaced, so any other holder of that
                // instance also ends up with an empty set. If value is the same instance, it is
                // cleared and then kept.
                _detailRelationDescriptorInstances?.Clear();
                _detailRelationDescriptorInstances = null;
                _detailRelationDescriptorInstances = value;
            }
        }

        /// <summary>
        ///     Gets a DisplayName as <see cref="BaseWithTitle.Title" />.
        /// </summary>
        [JsonIgnore]
        public string DisplayName => Title;

        /// <summary>
        ///     Gets or sets an expression, which is used internally to get all rows.
        /// </summary>
        [JsonIgnore]
        public string FilterExpression {
            get => _filterExpression;
            set => SetPropertyValue(ref _filterExpression, value, nameof(FilterExpression));
        }

        /// <summary>
        ///     Gets all field descriptors describing fields and calculated fields of this table.
        /// </summary>
        [JsonIgnore]
        public IEnumerable<IFieldDescriptor> FieldDescriptors => FieldDescriptorInstances;

        /// <summary>
        ///     Gets the <see cref="DataPropertyCategory.Field" /> field descriptors describing fields and calculated fields of
        ///     this table.
        /// </summary>
        [JsonIgnore]
        public ICollection<FieldDescriptor> FieldDescriptorInstances {
            get {
                if (_fieldDescriptorInstances != null) {
                    return _fieldDescriptorInstances;
                }

                // The collection is created empty and never loaded from DataFacade. Every add or
                // remove through this instance raises CollectionChanged, which sets IsModified.
                _fieldDescriptorInstances = new ObservableCollection<FieldDescriptor>();
                ((ObservableCollection<FieldDescriptor>)_fieldDescriptorInstances).CollectionChanged += (_, _) => IsModified = true;
                return _fieldDescriptorInstances;
            }
            // An assigned collection gets no CollectionChanged handler, so later changes through
            // it do not set IsModified. A null value makes the next read create a new, empty,
            // observed collection.
            set => _fieldDescriptorInstances = value;
        }

        /// <summary>
        ///     Gets or sets the field descriptor for the grouping field.
        /// </summary>
        [JsonProperty]
        public Guid? GroupingFieldObjectId {
            get => _groupingFieldObjectId;
            set => SetPropertyValue(ref _groupingFieldObjectId, value, nameof(GroupingFieldObjectId));
        }

        /// <summary>
        /// Gets the name to link this table in a structured dataset.
        /// </summary>
        [JsonIgnore]
        public override string GroupName => $"{GetType().Name}.{ObjectId.ToStringWithoutBraces()}";

        /// <summary>
        ///     Gets a value indicating whether this instance supports field descriptors.
        /// </summary>
        [JsonIgnore]
        public bool HasFieldDescriptors => _fieldDescriptorInstances != null;

        /// <summary>
        ///     Gets a value indicating whether this instance has detail relations.
        /// </summary>
        [JsonIgnore]
        public bool HasDetailRelationDescriptors => _detailRelationDescriptorInstances != null;

        /// <summary>
        ///     Gets a value indicating whether this instance has indexes.
        /// </summary>
        [JsonIgnore]
        public bool HasIndexDescriptors => _indexDescriptorInstances != null;

        /// <summary>
        ///     Gets a value indicating whether this instance has master relations.
        /// </summary>
        [JsonIgnore]
        public bool HasMasterRelationDescriptors => _masterRelationDescriptorInstances != null;

        /// <summary>
        ///     Gets or sets a Boolean value indicating whether to include new tenants by default.
        /// </summary>
        [JsonIgnore]
        public bool IncludeNewTenants {
            get => _includeNewTenants;
            set => SetPropertyValue(ref _includeNewTenants, value, nameof(IncludeNewTenants));
        }

        /// <summary>
        ///     Gets a list of all indexes available on this table
        /// </summary>
        [JsonIgnore]
        public IEnumerable<IIndexDescriptor> Indexes => IndexDescriptorInstances;

        /// <summary>
        ///     Gets a list of all indexes available on this table
        /// </summary>
        [JsonIgnore]
        public IEnumerable<IIndexDescriptor> IndexDescriptors => IndexDescriptorInstances;

        /// <summary>
        ///     Gets a list of all index descriptors available on this table
        /// </summary>
        [JsonIgnore]
        public ICollection<IndexDescriptor> IndexDescriptorInstances {
            get {
                if (_indexDescriptorInstances != null) {
                    return _indexDescriptorInstances;
                }

                // Unlike fields and relations, the first read of this property fills the
                // collection from DataFacade with the stored indexes of this table, keeping only
                // IndexDescriptor instances. DataFacade is null when no ISharedMetadataContext
                // service is registered, and that first read then throws.
                _indexDescriptorInstances = new ObservableCollection<IndexDescriptor>(DataFacade.GetIndexes(ObjectId, false).OfType<IndexDescriptor>());
                ((ObservableCollection<IndexDescriptor>)_indexDescriptorInstances).CollectionChanged += (_, _) => IsModified = true;
                return _indexDescriptorInstances;
            }
            // An assigned collection gets no CollectionChanged handler, and a null value makes the
            // next read query DataFacade again.
            set => _indexDescriptorInstances = value;
        }

        /// <summary>
        ///     Gets a value indicating whether this descriptor describes structured data
        /// </summary>
        /// <remarks>Structured data consists of linked subjects and events/documents.</remarks>
        public bool IsStructuredData {
            get {
                // Both ids must be set and must not equal Guid.Empty. A table with only a grouping
                // field, or only a subject field, is not structured data.
                if (GroupingFieldObjectId.HasValue && GroupingFieldObjectId != Guid.Empty && SubjectFieldObjectId.HasValue && SubjectFieldObjectId != Guid.Empty) {
                    return true;
                }

                return false;
            }
        }

        /// <summary>
        ///     Gets a list of relations to tables which this table references.
        /// </summary>
        [JsonIgnore]
        public IEnumerable<IRelationDescriptor> MasterRelations => MasterRelationDescriptorInstances;

        /// <summary>
        ///     Gets or sets the relations defining tables, which this table references.
        /// </summary>
        public ICollection<RelationDescriptor> MasterRelationDescriptorInstances {
            get => _masterRelationDescriptorInstances ?? (_masterRelationDescriptorInstances = new HashSet<RelationDescriptor>());
            set {
                // The old collection is cleared before it is replaced, so any other holder of that
                // instance also sees it emptied. Assigning the current instance back clears it.
                _masterRelationDescriptorInstances?.Clear();
                _masterRelationDescriptorInstances = null;
                _masterRelationDescriptorInstances = value;
            }
        }

        /// <summary>
        ///     Gets or sets the MultiTenancyOptions used for this table.
        /// </summary>
        [JsonIgnore]
        public MultiTenancyOptions MultiTenancyOptions {
            get => _multiTenancyOptions;
            set => SetPropertyValue(ref _multiTenancyOptions, value, nameof(MultiTenancyOptions));
        }

        /// <summary>
        ///     Gets the number of marked records.
        /// </summary>
        /// <exception cref="NotSupportedException">Always thrown.</exception>
        public int MarkedRecordCount => throw new NotSupportedException();

        /// <summary>
        ///     Gets the master table which contains the parent data for this table.
        /// </summary>
        public ITableDescriptor PrimaryMaster => throw new NotSupportedException();

        /// <summary>
        ///     Gets or sets the permission to retrieve data from this table.
        /// </summary>
        [JsonIgnore]
        public string ReadPermissionListExpression {
            get => _readPermissionListExpression;
            set => SetPropertyValue(ref _readPermissionListExpression, value, nameof(ReadPermissionListExpression));
        }

        /// <summary>
        ///     Gets or sets the users allowed retrieving data from this table.
        /// </summary>
        [JsonIgnore]
        public string ReadUserListExpression {
            get => _readUserListExpression;
            set => SetPropertyValue(ref _readUserListExpression, value, nameof(ReadUserListExpression));
        }

        /// <summary>
        ///     Gets or sets the name of the physical table.
        /// </summary>
        [JsonProperty]
        public string SqlName {
            get => _sqlName;
            set => SetPropertyValue(ref _sqlName, value, nameof(SqlName));
        }

        /// <summary>
        ///     Gets a integer which is incremented each time a table receives or loses a user mark in order to keep track of
        ///     tables with updated user marks.
        /// </summary>
        public int SqlUserMarksCookie => throw new NotSupportedException();

        /// <summary>
        ///     Gets or sets the field descriptor for the subject field.
        /// </summary>
        [JsonProperty]
        public Guid? SubjectFieldObjectId {
            get => _subjectFieldObjectId;
            set => SetPropertyValue(ref _subjectFieldObjectId, value, nameof(SubjectFieldObjectId));
        }

        /// <summary>
        ///     Gets a value containing unmarked records
        /// </summary>
        public int UnmarkedRecordCount => throw new NotSupportedException();

        /// <summary>
        ///     Gets or sets the permission to modify data stored in this table.
        /// </summary>
        [JsonIgnore]
        public string WritePermissionListExpression {
            get => _writePermissionListExpression;
            set => SetPropertyValue(ref _writePermissionListExpression, value, nameof(WritePermissionListExpression));
        }

        /// <summary>
        ///     Gets or sets the users allowed modifying data in this table.
        /// </summary>
        [JsonIgnore]
        public string WriteUserListExpression {
            get => _writeUserListExpression;
            set => SetPropertyValue(ref _writeUserListExpression, value, nameof(WriteUserListExpression));
        }

        /// <summary>
        ///     Gets the field descriptors indicating which fields are viewable by the current <see cref="IUser" />
        /// </summary>
        public IEnumerable<IFieldDescriptor> CanReadFromFields => throw new NotSupportedException();

        /// <summary>
        ///     Gets the field descriptors indicating which fields are writable by the current <see cref="IUser" />
        /// </summary>
        public IEnumerable<IFieldDescriptor> CanWriteToFields => throw new NotSupportedException();

        /// <summary>
        ///     Gets the permissions for this Table
        /// </summary>
        public IEnumerable<IPermission2> Permissions => throw new NotSupportedException();

        /// <summary>
        ///     Gets a enumerable of all tenants to which this user belongs directly.
        /// </summary>
        public IEnumerable<ITenant> Tenants => throw new NotSupportedException();

        /// <summary>
        ///     Gets a enumerable of all users structured by providers.
        /// </summary>
        public IEnumerable<IUser> Users => throw new NotSupportedException();

        #endregion

        #region UML properties

        /// <summary>
        ///     Gets or sets the permission to create a new row within this table.
        /// </summary>
        public Guid? CreatePermissionObjectId {
            get => _createPermissionObjectId;
            set => SetPropertyValue(ref _createPermissionObjectId, value, nameof(CreatePermissionObjectId));
        }

        /// <summary>
        ///     Gets or sets the permission to delete a row within this table.
        /// </summary>
        public Guid? DeletePermissionObjectId {
            get => _deletePermissionObjectId;
            set => SetPropertyValue(ref _deletePermissionObjectId, value, nameof(DeletePermissionObjectId));
        }

        /// <summary>
        ///     Gets or sets the permission to retrieve data from a row within this table.
        /// </summary>
        public Guid? ReadPermissionObjectId {
            get => _readPermissionObjectId;
            set => SetPropertyValue(ref _readPermissionObjectId, value, nameof(ReadPermissionObjectId));
        }

        /// <summary>
        ///     Gets or sets the permission to modify an existing row within this table.
        /// </summary>
        public Guid? UpdatePermissionObjectId {
            get => _updatePermissionObjectId;
            set => SetPropertyValue(ref _updatePermissionObjectId, value, nameof(UpdatePermissionObjectId));
        }

        /// <summary>
        ///     Gets a value indicating whether is new.
        /// </summary>
        bool IDataEntityBase.IsNew => IsNew;

        /// <summary>
        ///     Gets or sets service component for accessing database.
        /// </summary>
        private ISharedMetadataFacade DataFacade {
            // The facade is resolved once and cached. When no ISharedMetadataContext service is
            // registered the result is null, so the lookup runs again on the next access instead
            // of being cached as null.
            get => _dataFacade ?? (_dataFacade = ComponentFactory.HasService<ISharedMetadataContext>() ? ComponentFactory.GetService<ISharedMetadataContext>().SharedMetadataFacade : null);
            set => _dataFacade = value;
        }

        #endregion

        #region public methods

        /// <summary>
        ///     Adds the specified element.
        /// </summary>
        /// <param name="element">The element.</param>
        public void Add(IDataEntityBase element) {
            switch (element) {
                case FieldDescriptor field:
                    AddFieldDescriptor(field);
                    break;
                case IndexDescriptor indexDescriptor:
                    AddIndexDescriptor(indexDescriptor);
                    break;
                case RelationDescriptor relation:
                    // The role is chosen from the side that matches this table. A self-relation,
                    // where both ids equal ObjectId, is always stored as a detail relation.
                    if (relation.MasterTableObjectId == ObjectId) {
                        AddDetailRelationDescriptor(relation);
                    }
                    else if (relation.DetailTableObjectId == ObjectId) {
                        AddMasterRelationDescriptor(relation);
                    }
                    else {
                        // Relations that name this table on neither side are refused and nothing
                        // is stored.
                        throw new ArgumentException("Neither MasterTableObjectId nor DetailTableObjectId are set correctly in RelationDescriptor");
                    }

                    break;
                case DataProperty property:
                    AddProperty(property);
                    break;
                default:
                    // Any other type, for example a plain IDataEntityBase, is refused. A null
                    // element does not match any case and fails while building this message.
                    throw new ArgumentException($"Cannot add an element of type '{element.GetType().FullName}'");
            }
        }

        /// <summary>
        ///     Adds a relation to a table which this table references.
        /// </summary>
        /// <param name="relation">The relation to add.</param>
        /// <exception cref="DuplicateEntryException">Thrown if the relation is already known to this table</exception>
        /// <exception cref="CircularReferenceException">Thrown if the reverse relation is already known to this table</exception>
        public void AddMasterRelationDescriptor(RelationDescriptor relation) {
            // A duplicate is a relation with the same master and detail table ids. Other relation
            // properties are not compared, so a second relation between the same pair is refused.
            if (MasterRelationDescriptorInstances.FirstOrDefault(p => p.MasterTableObjectId == relation.MasterTableObjectId && p.DetailTableObjectId == relation.DetailTableObjectId) != null) {
                throw new DuplicateEntryException("This relation already exists");
            }

            // The reverse relation has the two table ids swapped. It is looked up in the detail
            // set, because this table would be master in that relation. For example, if A
            // references B, B cannot also be registered as referencing A through this table.
            if (DetailRelationDescriptorInstances.FirstOrDefault(p => p.MasterTableObjectId == relation.DetailTableObjectId && p.DetailTableObjectId == relation.MasterTableObjectId) != null) {
                throw new CircularReferenceException("The reverse relation already exists");
            }

            // Both checks run before the add, so a refused relation leaves the set and IsModified
            // as they were.
            MasterRelationDescriptorInstances.Add(relation);
            IsModified = true;
        }

        /// <summary>
        ///     Adds a relation where this table is the master table.
        /// </summary>
        /// <param name="relation">The relation to add.</param>
        /// <exception cref="DuplicateEntryException">Thrown if the relation is already known to this table</exception>
        /// <exception cref="CircularReferenceException">Thrown if the reverse relation is already known to this table</exception>
        public void AddDetailRelationDescriptor(RelationDescriptor relation) {
            // The same pair of table ids counts as a duplicate, whatever the other properties
            // hold.
            if (DetailRelationDescriptorInstances.FirstOrDefault(p => p.MasterTableObjectId == relation.MasterTableObjectId && p.DetailTableObjectId == relation.DetailTableObjectId) != null) {
                throw new DuplicateEntryException("This relation already exists");
            }

            // The swapped pair is looked up among the master relations, where this table is the
            // detail.
            if (MasterRelationDescriptorInstances.FirstOrDefault(p => p.MasterTableObjectId == relation.DetailTableObjectId && p.DetailTableObjectId == relation.MasterTableObjectId) != null) {
                throw new CircularReferenceException("The reverse relation already exists");
            }

            DetailRelationDescriptorInstances.Add(relation);
            IsModified = true;
        }

        /// <summary>
        ///     Adds a field descriptor to this table, replacing a field with the same name.
        /// </summary>
        /// <param name="field">The field descriptor to add.</param>
        public void AddFieldDescriptor(IFieldDescriptor field) {
            Guard.ArgumentIsOfType<FieldDescriptor>(field);
            // Names are matched case-insensitively with invariant culture, so "Name" replaces
            // "NAME". The null-conditional operator keeps the lookup from creating the collection
            // when nothing is there yet.
            var existingField = _fieldDescriptorInstances?.FirstOrDefault(p => p.Name.Equals(field.Name, StringComparison.InvariantCultureIgnoreCase));
            if (existingField != null) {
                // Removing and then adding raises CollectionChanged twice. The replacing field
                // goes to the end of the list, not into the old position.
                FieldDescriptorInstances.Remove(existingField);
            }

            FieldDescriptorInstances.Add((FieldDescriptor)field);
        }

        /// <summary>
        ///     Adds a index descriptor to this table, replacing an index with the same ObjectId or name.
        /// </summary>
        /// <param name="indexDescriptor">The index descriptor to add.</param>
        public void AddIndexDescriptor(IIndexDescriptor indexDescriptor) {
            Guard.ArgumentIsOfType<IndexDescriptor>(indexDescriptor);

            // Index descriptors do a lot of lookups afterwards.  We need to ensure that neither their name nor their ObjectId collide.

            // If this index descriptor is already included, we remove it and add the new one.
            var matchingDescriptorById = IndexDescriptorInstances.FirstOrDefault(p => p.ObjectId == indexDescriptor.ObjectId);
            // At most one existing entry is replaced. If one entry matches the ObjectId and a
            // different entry matches the name, the entry with that name stays, and two indexes
            // then share the name.
            if (matchingDescriptorById == null) {
                var matchingDescriptorByName = IndexDescriptorInstances.FirstOrDefault(p => p.Name.Equals(indexDescriptor.Name, StringComparison.InvariantCultureIgnoreCase));
                matchingDescriptorById = matchingDescriptorByName;
            }

            if (matchingDescriptorById != null) {
                IndexDescriptorInstances.Remove(matchingDescriptorById);
            }

            // The collection is read through the property at this point, so on first use it is
            // loaded from DataFacade before the new index is added.
            IndexDescriptorInstances.Add((IndexDescriptor)indexDescriptor);
        }

        /// <summary>
        ///     Removes the specified element.
        /// </summary>
        /// <param name="element">The element.</param>
        /// <exception cref="ArgumentException">Cannot remove an element of type '{element.GetType().FullName}'</exception>
        public void Remove(IDataEntityBase element) {
            switch (element) {
                case FieldDescriptor field:
                    RemoveFieldDescriptor(field);
                    break;
                // Relations are not handled in this switch. A RelationDescriptor falls through to
                // the DataProperty case or the default case, depending on its type.
                case IndexDescriptor indexDescriptor:
                    RemoveIndexDescriptor(indexDescriptor);
                    break;
                case DataProperty property:
                    RemoveProperty(property);
                    break;
                default:
                    throw new ArgumentException($"Cannot remove an element of type '{element.GetType().FullName}'");
            }
        }

        /// <summary>
        ///     Removes a field descriptor from this table.
        /// </summary>
        /// <param name="field">The field descriptor to remove.</param>
        public void RemoveFieldDescriptor(IFieldDescriptor field) {
            // Fields are matched by name, case-insensitively, and not by instance. If the
            // collection was never created, nothing is removed and no exception is thrown.
            var matchingField = _fieldDescriptorInstances?.FirstOrDefault(p => p.Name.Equals(field.Name, StringComparison.InvariantCultureIgnoreCase));
            if (matchingField != null) {
                // The removal goes through the observable collection, so IsModified is set only
                // when a match was actually removed.
                _fieldDescriptorInstances.Remove(matchingField);
            }
        }

        /// <summary>
        ///     Removes a index descriptor from this table.
        /// </summary>
        /// <param name="indexDescriptor">The index descriptor to remove.</param>
        public void RemoveIndexDescriptor(IIndexDescriptor indexDescriptor) {
            // If this index descriptor is already included, we remove it
            var matchingDescriptorById = _indexDescriptorInstances?.FirstOrDefault(p => p.ObjectId == indexDescriptor.ObjectId);
            // As in AddIndexDescriptor, an ObjectId match is preferred over a name match, so at
            // most one entry is removed.
            if (matchingDescriptorById == null) {
                var matchingDescriptorByName = _indexDescriptorInstances?.FirstOrDefault(p => p.Name.Equals(indexDescriptor.Name, StringComparison.InvariantCultureIgnoreCase));
                matchingDescriptorById = matchingDescriptorByName;
            }

            // The backing field is used directly, so a removal never triggers loading the indexes
            // from DataFacade.
            if (matchingDescriptorById != null) {
                _indexDescriptorInstances.Remove(matchingDescriptorById);
            }
        }

        /// <summary>
        ///     Returns a <see cref="string" /> that represents this instance.
        /// </summary>
        /// <returns>
        ///     A <see cref="string" /> that represents this instance.
        /// </returns>
        public override string ToString() {
            // The DisplayName is Title, which can be empty, so the ObjectId keeps the text
            // distinguishable between tables.
            return $"TableDescriptor: {DisplayName}|{ObjectId}";
        }

        #endregion

        #region protected methods

        /// <summary>
        ///     Loads the property group.
        /// </summary>
        /// <returns>IPropertyGroup.</returns>
        protected override IPropertyGroup LoadPropertyGroup() {
            var loadedInstance = DataFacade?.GetPropertyGroup(ObjectId, true) as PropertyGroup;
            if (loadedInstance != null) {
                // Properties are sorted by Name with the default string ordering, and the sorted
                // result replaces the loaded list.
                loadedInstance.PropertyInstances = loadedInstance.PropertyInstances.OrderBy(o => o.Name).ToList();
                return loadedInstance;
            }

            // When no facade is available or the group cannot be loaded as a PropertyGroup, an
            // empty group keyed by this table is returned, with false passed as the last argument.
            return new PropertyGroup(ObjectId, GroupName, false);
        }

        #endregion
    }
}
