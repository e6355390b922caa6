/*
 * Maps the metadata domain types onto tables in the "org" schema for Entity Framework Core, as one
 * part of a partial data context derived from SharedDataContext. OnModelCreating lets the base
 * class configure the model first, then configures twelve entities one block at a time. For each
 * entity it names the table and primary key, the private backing field behind each persisted
 * property, any column renames and value conversions, its relationships, and the members EF Core
 * must leave out of the model. Most blocks repeat the same audit columns, store-generated
 * UniqueId, property-group link and title-translation collection, so a change to one of these
 * patterns usually has to be made in every block.
 */
namespace braraVio.Metadata.SqlProvider
{
    using braraVio.Data.SqlProvider;
    using braraVio.Metadata.Contracts.ComponentModel;
    using braraVio.Metadata.Shared;
    using Microsoft.EntityFrameworkCore;
    using System;

    public partial class MetadataDataContext: SharedDataContext
    {
        /// <summary>
        /// EF Core calls this while building the model, which by default happens once per context
        /// type and is then cached, so the mapping is fixed for the process rather than chosen per
        /// instance or per query. Fluent calls for the same aspect of a member replace earlier
        /// ones, so the order of the base call against the blocks below decides which setting wins.
        /// Within a block, ordering is free, since EF Core assembles the whole model before using
        /// it.
        /// </summary>
        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            // Runs the base configuration before anything else, so that any setting below for the
            // same entity or member overrides what SharedDataContext applied. If this call were
            // moved to the end, the base configuration would override these mappings instead.
            base.OnModelCreating(modelBuilder);

            // TableDescriptor entity...

            modelBuilder.Entity<TableDescriptor>().ToTable("TableDescriptors", "org");
            // HasField names the private field that EF Core reads and writes for the property, so
            // materialized rows fill that field rather than going through the property. The string
            // must match a real field of the entity; renaming the field without updating the
            // string makes model building throw. Every mapped property in this method follows this
            // pattern.
            modelBuilder.Entity<TableDescriptor>().Property(p => p.ObjectId).HasField("_objectId");
            // UniqueId is marked as generated by the store on both insert and update. EF Core
            // therefore expects the database to produce it and reads the new value back after each
            // SaveChanges, so code that needs the current value must read it after saving. Every
            // entity block in this method configures UniqueId the same way.
            modelBuilder.Entity<TableDescriptor>().Property(p => p.UniqueId).HasField("_uniqueId").ValueGeneratedOnAddOrUpdate();
            modelBuilder.Entity<TableDescriptor>().Property(p => p.Name).HasField("_name");
            // The property and its column have different names: CreatedByObjectId is stored in
            // CreatedBy, and ModifiedByObjectId is stored in ModifiedBy. Raw SQL must use the
            // column names. Every block below maps this rename the same way, except
            // PersistedVariableValue's, which maps no audit columns.
            modelBuilder.Entity<TableDescriptor>().Property(p => p.CreatedByObjectId).HasField("_createdByObjectId").HasColumnName("CreatedBy");
            modelBuilder.Entity<TableDescriptor>().Property(p => p.CreatedOn).HasField("_createdOn");
            modelBuilder.Entity<TableDescriptor>().Property(p => p.ModifiedByObjectId).HasField("_modifiedByObjectId").HasColumnName("ModifiedBy");
            modelBuilder.Entity<TableDescriptor>().Property(p => p.ModifiedOn).HasField("_modifiedOn");
            modelBuilder.Entity<TableDescriptor>().Property(p => p.Comment).HasField("_comment");
            modelBuilder.Entity<TableDescriptor>().Property(p => p.DeletePermissionExpression).HasField("_deletePermissionExpression");
            modelBuilder.Entity<TableDescriptor>().Property(p => p.FilterExpression).HasField("_filterExpression");
            modelBuilder.Entity<TableDescriptor>().Property(p => p.IncludeNewTenants).HasField("_includeNewTenants");
            // The value converter stores MultiTenancyOptions as a 32-bit integer, while the other
            // converted members in this method use Int16. If the property is an enum, only its
            // numeric value reaches the database, so renumbering its members changes the meaning
            // of rows already stored.
            modelBuilder.Entity<TableDescriptor>().Property(p => p.MultiTenancyOptions).HasField("_multiTenancyOptions").HasConversion<Int32>();
            modelBuilder.Entity<TableDescriptor>().Property(p => p.ReadPermissionListExpression).HasField("_readPermissionListExpression");
            modelBuilder.Entity<TableDescriptor>().Property(p => p.ReadUserListExpression).HasField("_readUserListExpression");
            modelBuilder.Entity<TableDescriptor>().Property(p => p.SqlName).HasField("_sqlName");
            modelBuilder.Entity<TableDescriptor>().Property(p => p.StaticTitle).HasField("_staticTitle");
            modelBuilder.Entity<TableDescriptor>().Property(p => p.WritePermissionListExpression).HasField("_writePermissionListExpression");
            modelBuilder.Entity<TableDescriptor>().Property(p => p.WriteUserListExpression).HasField("_writeUserListExpression");
            // The grouping and subject field ids are stored as plain columns. This method
            // configures no relationship or navigation for them.
            modelBuilder.Entity<TableDescriptor>().Property(p => p.GroupingFieldObjectId).HasField("_groupingFieldObjectId");
            modelBuilder.Entity<TableDescriptor>().Property(p => p.SubjectFieldObjectId).HasField("_subjectFieldObjectId");

            // Only the four permission ids are persisted. The CanCreate, CanDelete, CanRead and
            // CanUpdate members are excluded further down, so they are never loaded from columns
            // or saved to them.
            modelBuilder.Entity<TableDescriptor>().Property(p => p.CreatePermissionObjectId).HasField("_createPermissionObjectId");
            modelBuilder.Entity<TableDescriptor>().Property(p => p.DeletePermissionObjectId).HasField("_deletePermissionObjectId");
            modelBuilder.Entity<TableDescriptor>().Property(p => p.ReadPermissionObjectId).HasField("_readPermissionObjectId");
            modelBuilder.Entity<TableDescriptor>().Property(p => p.UpdatePermissionObjectId).HasField("_updatePermissionObjectId");

            // ObjectId matches neither of EF Core's key-naming conventions, "Id" and type name
            // plus "Id". Without this explicit HasKey, model building would fail because the
            // entity would have no primary key. Every block in this method declares its key the
            // same way.
            modelBuilder.Entity<TableDescriptor>().HasKey(p => p.ObjectId);

            // One table descriptor owns many field descriptors through
            // FieldDescriptor.TableObjectId. WithOne() without an argument means the field side
            // has no navigation back to the table. IsRequired(false) makes the link optional, so a
            // field descriptor need not have an owning table.
            modelBuilder.Entity<TableDescriptor>().HasMany(m => m.FieldDescriptorInstances)
                .WithOne().HasForeignKey(fk => fk.TableObjectId).IsRequired(false);

            // Index descriptors are attached in the same way through
            // IndexDescriptor.TableObjectId. The IndexDescriptor block excludes Table and
            // TableInstance, so this collection and the TableObjectId column are the only mapped
            // link between the two entities.
            modelBuilder.Entity<TableDescriptor>().HasMany(m => m.IndexDescriptorInstances)
                .WithOne().HasForeignKey(fk => fk.TableObjectId).IsRequired(false);

            // Translation rows are matched by comparing their ReferenceObjectId to this
            // descriptor's ObjectId. For example, a translation with ReferenceObjectId 42 loads
            // under the table descriptor whose ObjectId is 42. Naming ObjectId as the principal
            // key gives the same result as the blocks that omit it, because ObjectId is already
            // the primary key.
            modelBuilder.Entity<TableDescriptor>().HasMany(m => m.TitleTranslationInstances)
                .WithOne().HasForeignKey(fk => fk.ReferenceObjectId).HasPrincipalKey(pk => pk.ObjectId)
                .IsRequired(false);

            // This is a shared-key link: the descriptor's own ObjectId also acts as the foreign
            // key to the property group's ObjectId. For example, a descriptor with ObjectId 42
            // pairs with the group whose ObjectId is 42, when such a row exists. WithMany() with
            // no argument leaves the group side without a navigation. Most blocks below repeat
            // this pattern.
            modelBuilder.Entity<TableDescriptor>().HasOne(o => o.PropertyGroupInstance)
                .WithMany().HasPrincipalKey(pk => pk.ObjectId).HasForeignKey(fk => fk.ObjectId).IsRequired(false);

            // Ignored members are left out of the model entirely, so EF Core never loads them,
            // saves them or gives them columns. A LINQ query that filters or sorts on one of them
            // cannot be translated to SQL. A new public member that should not be persisted needs
            // its own Ignore; otherwise EF Core conventions may try to map it as a column or
            // relationship.
            modelBuilder.Entity<TableDescriptor>().Ignore(p => p.IndexDescriptors);
            modelBuilder.Entity<TableDescriptor>().Ignore(p => p.Indexes);
            modelBuilder.Entity<TableDescriptor>().Ignore(p => p.CanCreate);
            modelBuilder.Entity<TableDescriptor>().Ignore(p => p.CanDelete);
            modelBuilder.Entity<TableDescriptor>().Ignore(p => p.CanRead);
            modelBuilder.Entity<TableDescriptor>().Ignore(p => p.CanUpdate);
            modelBuilder.Entity<TableDescriptor>().Ignore(p => p.DisplayName);
            modelBuilder.Entity<TableDescriptor>().Ignore(p => p.IsEntryTracked);
            modelBuilder.Entity<TableDescriptor>().Ignore(p => p.IsStructuredData);
            modelBuilder.Entity<TableDescriptor>().Ignore(p => p.IsModified);
            modelBuilder.Entity<TableDescriptor>().Ignore(p => p.Creator);
            modelBuilder.Entity<TableDescriptor>().Ignore(p => p.Modifier);
            // Title is not a column. Only StaticTitle and the TitleTranslationInstances rows are
            // mapped for this entity.
            modelBuilder.Entity<TableDescriptor>().Ignore(p => p.Title);
            modelBuilder.Entity<TableDescriptor>().Ignore(p => p.Properties);
            modelBuilder.Entity<TableDescriptor>().Ignore(p => p.PropertyGroup);
            // The RelationDescriptor block links relations to tables only from the relation side,
            // through DetailTableInstance and MasterTableInstance, and it declares no collection
            // on the table side. These two collections are ignored here, so EF Core does not fill
            // them.
            modelBuilder.Entity<TableDescriptor>().Ignore(p => p.DetailRelationDescriptorInstances);
            modelBuilder.Entity<TableDescriptor>().Ignore(p => p.MasterRelationDescriptorInstances);

            // FieldDescriptor entity...

            modelBuilder.Entity<FieldDescriptor>().ToTable("FieldDescriptors", "org");
            // FieldDescriptor uses the same field-backed pattern as TableDescriptor. Unlike
            // TableDescriptor, it maps no title translations and excludes PropertyGroupInstance,
            // so field descriptors have no property-group link in this model.
            modelBuilder.Entity<FieldDescriptor>().Property(p => p.ObjectId).HasField("_objectId");
            modelBuilder.Entity<FieldDescriptor>().Property(p => p.UniqueId).HasField("_uniqueId").ValueGeneratedOnAddOrUpdate();
            modelBuilder.Entity<FieldDescriptor>().Property(p => p.Name).HasField("_name");
            modelBuilder.Entity<FieldDescriptor>().Property(p => p.CreatedByObjectId).HasField("_createdByObjectId").HasColumnName("CreatedBy");
            modelBuilder.Entity<FieldDescriptor>().Property(p => p.CreatedOn).HasField("_createdOn");
            modelBuilder.Entity<FieldDescriptor>().Property(p => p.ModifiedByObjectId).HasField("_modifiedByObjectId").HasColumnName("ModifiedBy");
            modelBuilder.Entity<FieldDescriptor>().Property(p => p.ModifiedOn).HasField("_modifiedOn");
            modelBuilder.Entity<FieldDescriptor>().Property(p => p.Comment).HasField("_comment");
            modelBuilder.Entity<FieldDescriptor>().Property(p => p.DefaultValueExpression).HasField("_defaultValueExpression");
            modelBuilder.Entity<FieldDescriptor>().Property(p => p.IsDocument).HasField("_isDocument");
            modelBuilder.Entity<FieldDescriptor>().Property(p => p.IsNoInput).HasField("_isNoInput");
            modelBuilder.Entity<FieldDescriptor>().Property(p => p.IsNoUpdate).HasField("_isNoUpdate");
            modelBuilder.Entity<FieldDescriptor>().Property(p => p.LookupObjectId).HasField("_lookupObjectId");
            modelBuilder.Entity<FieldDescriptor>().Property(p => p.ReadPermissionObjectId).HasField("_readPermissionObjectId");
            modelBuilder.Entity<FieldDescriptor>().Property(p => p.SaveCheckErrorMessageExpression).HasField("_saveCheckErrorMessageExpression");
            modelBuilder.Entity<FieldDescriptor>().Property(p => p.SaveCheckExpression).HasField("_saveCheckExpression");
            modelBuilder.Entity<FieldDescriptor>().Property(p => p.SaveValueExpression).HasField("_saveValueExpression");
            modelBuilder.Entity<FieldDescriptor>().Property(p => p.StringLength).HasField("_stringLength");
            modelBuilder.Entity<FieldDescriptor>().Property(p => p.SqlName).HasField("_sqlName");
            // TableObjectId is the foreign key for the FieldDescriptorInstances collection
            // configured in the TableDescriptor block. That relationship is declared only from the
            // table side.
            modelBuilder.Entity<FieldDescriptor>().Property(p => p.TableObjectId).HasField("_tableObjectId");
            modelBuilder.Entity<FieldDescriptor>().Property(p => p.UpdatePermissionObjectId).HasField("_updatePermissionObjectId");
            // ValueType is stored through a 16-bit integer conversion, so only its numeric value
            // is saved. This matches Options on PersistedVariable and ReturnType on
            // CustomFunction.
            modelBuilder.Entity<FieldDescriptor>().Property(p => p.ValueType).HasField("_valueType").HasConversion<Int16>();

            // Because this relationship sets no IsRequired, EF Core decides whether it is required
            // from LookupObjectId's type. A nullable id makes the lookup optional, and a
            // non-nullable one requires every field descriptor to have one. The principal side
            // defaults to the lookup type's primary key, and WithMany() adds no collection there.
            modelBuilder.Entity<FieldDescriptor>().HasOne(o => o.LookupInstance)
                .WithMany().HasForeignKey(fk => fk.LookupObjectId);

            modelBuilder.Entity<FieldDescriptor>().HasKey(p => p.ObjectId);

            modelBuilder.Entity<FieldDescriptor>().Ignore(p => p.IsEntryTracked);
            modelBuilder.Entity<FieldDescriptor>().Ignore(p => p.IsStructuredData);
            modelBuilder.Entity<FieldDescriptor>().Ignore(p => p.IsModified);
            modelBuilder.Entity<FieldDescriptor>().Ignore(p => p.Creator);
            modelBuilder.Entity<FieldDescriptor>().Ignore(p => p.Modifier);
            // LookupValues is not loaded by EF Core. Only LookupObjectId and the LookupInstance
            // navigation are mapped for the lookup.
            modelBuilder.Entity<FieldDescriptor>().Ignore(p => p.LookupValues);
            modelBuilder.Entity<FieldDescriptor>().Ignore(p => p.Properties);
            modelBuilder.Entity<FieldDescriptor>().Ignore(p => p.PropertyGroupInstance);
            modelBuilder.Entity<FieldDescriptor>().Ignore(p => p.PropertyGroup);

            // IndexDescriptor entity...

            modelBuilder.Entity<IndexDescriptor>().ToTable("IndexDescriptors", "org");
            // IndexDescriptor stores its own title id, position and flags as columns. Its link to
            // the owning table is carried only by the TableObjectId column.
            modelBuilder.Entity<IndexDescriptor>().Property(p => p.ObjectId).HasField("_objectId");
            modelBuilder.Entity<IndexDescriptor>().Property(p => p.UniqueId).HasField("_uniqueId").ValueGeneratedOnAddOrUpdate();
            modelBuilder.Entity<IndexDescriptor>().Property(p => p.Name).HasField("_name");
            modelBuilder.Entity<IndexDescriptor>().Property(p => p.CreatedByObjectId).HasField("_createdByObjectId").HasColumnName("CreatedBy");
            modelBuilder.Entity<IndexDescriptor>().Property(p => p.CreatedOn).HasField("_createdOn");
            modelBuilder.Entity<IndexDescriptor>().Property(p => p.ModifiedByObjectId).HasField("_modifiedByObjectId").HasColumnName("ModifiedBy");
            modelBuilder.Entity<IndexDescriptor>().Property(p => p.ModifiedOn).HasField("_modifiedOn");
            modelBuilder.Entity<IndexDescriptor>().Property(p => p.Comment).HasField("_comment");
            modelBuilder.Entity<IndexDescriptor>().Property(p => p.IsAutoCount).HasField("_isAutoCount");
            modelBuilder.Entity<IndexDescriptor>().Property(p => p.IsUnique).HasField("_isUnique");
            modelBuilder.Entity<IndexDescriptor>().Property(p => p.ParserExpression).HasField("_parserExpression");
            modelBuilder.Entity<IndexDescriptor>().Property(p => p.Position).HasField("_position");
            modelBuilder.Entity<IndexDescriptor>().Property(p => p.StaticTitle).HasField("_staticTitle");
            modelBuilder.Entity<IndexDescriptor>().Property(p => p.StringLength).HasField("_stringLength");
            modelBuilder.Entity<IndexDescriptor>().Property(p => p.SqlExpression).HasField("_sqlExpression");
            modelBuilder.Entity<IndexDescriptor>().Property(p => p.TableObjectId).HasField("_tableObjectId");
            modelBuilder.Entity<IndexDescriptor>().Property(p => p.TitleExpression).HasField("_titleExpression");
            // TitleObjectId is a plain column. No relationship is configured for it in this
            // method, and Title itself is excluded below.
            modelBuilder.Entity<IndexDescriptor>().Property(p => p.TitleObjectId).HasField("_titleObjectId");

            // This is the same shared-key property-group link used for table descriptors: the
            // index descriptor's ObjectId is matched to a group with an equal ObjectId.
            modelBuilder.Entity<IndexDescriptor>().HasOne(o => o.PropertyGroupInstance)
                .WithMany().HasPrincipalKey(pk => pk.ObjectId).HasForeignKey(fk => fk.ObjectId).IsRequired(false);

            // This block names no principal key, so EF Core uses the primary key ObjectId. That
            // gives the same matching on ReferenceObjectId as the TableDescriptor block.
            modelBuilder.Entity<IndexDescriptor>().HasMany(m => m.TitleTranslationInstances)
                .WithOne().HasForeignKey(fk => fk.ReferenceObjectId).IsRequired(false);

            modelBuilder.Entity<IndexDescriptor>().HasKey(p => p.ObjectId);

            modelBuilder.Entity<IndexDescriptor>().Ignore(p => p.IsEntryTracked);
            modelBuilder.Entity<IndexDescriptor>().Ignore(p => p.IsModified);
            modelBuilder.Entity<IndexDescriptor>().Ignore(p => p.Creator);
            modelBuilder.Entity<IndexDescriptor>().Ignore(p => p.Modifier);
            // With both Table and TableInstance ignored, an index descriptor loaded on its own
            // never has its table set by EF Core. Reaching the table requires the TableObjectId
            // value or loading through the table's IndexDescriptorInstances.
            modelBuilder.Entity<IndexDescriptor>().Ignore(i => i.Table);
            modelBuilder.Entity<IndexDescriptor>().Ignore(i => i.TableInstance);
            modelBuilder.Entity<IndexDescriptor>().Ignore(i => i.Title);
            modelBuilder.Entity<IndexDescriptor>().Ignore(p => p.Properties);
            modelBuilder.Entity<IndexDescriptor>().Ignore(p => p.PropertyGroup);

            // RelationDescriptor entity...

            modelBuilder.Entity<RelationDescriptor>().ToTable("RelationDescriptors", "org");
            // This block declares its key before its properties, which works the same as the other
            // blocks because fluent calls are not order-dependent. Name is excluded below, so
            // relation descriptors have no Name column.
            modelBuilder.Entity<RelationDescriptor>().HasKey(p => p.ObjectId);
            modelBuilder.Entity<RelationDescriptor>().Property(p => p.ObjectId).HasField("_objectId");
            modelBuilder.Entity<RelationDescriptor>().Property(p => p.UniqueId).HasField("_uniqueId").ValueGeneratedOnAddOrUpdate();
            modelBuilder.Entity<RelationDescriptor>().Property(p => p.CreatedByObjectId).HasField("_createdByObjectId").HasColumnName("CreatedBy");
            modelBuilder.Entity<RelationDescriptor>().Property(p => p.CreatedOn).HasField("_createdOn");
            modelBuilder.Entity<RelationDescriptor>().Property(p => p.ModifiedByObjectId).HasField("_modifiedByObjectId").HasColumnName("ModifiedBy");
            modelBuilder.Entity<RelationDescriptor>().Property(p => p.ModifiedOn).HasField("_modifiedOn");
            modelBuilder.Entity<RelationDescriptor>().Property(p => p.Comment).HasField("_comment");
            modelBuilder.Entity<RelationDescriptor>().Property(p => p.IsPrimary).HasField("_isPrimary");
            modelBuilder.Entity<RelationDescriptor>().Property(p => p.StaticTitle).HasField("_staticTitle");
            modelBuilder.Entity<RelationDescriptor>().Property(p => p.TitleExpression).HasField("_titleExpression");
            // These four ids are the foreign keys for the DetailIndexInstance,
            // DetailTableInstance, MasterIndexInstance and MasterTableInstance relationships
            // configured next.
            modelBuilder.Entity<RelationDescriptor>().Property(p => p.DetailIndexObjectId).HasField("_detailIndexObjectId");
            modelBuilder.Entity<RelationDescriptor>().Property(p => p.DetailTableObjectId).HasField("_detailTableObjectId");
            modelBuilder.Entity<RelationDescriptor>().Property(p => p.MasterIndexObjectId).HasField("_masterIndexObjectId");
            modelBuilder.Entity<RelationDescriptor>().Property(p => p.MasterTableObjectId).HasField("_masterTableObjectId");

            // The navigation names end in "Instance", so EF Core's naming conventions would not
            // pair them with DetailIndexObjectId and the other ids. Without the explicit
            // HasForeignKey calls, EF Core would add shadow foreign-key properties instead. Each
            // of the four links sets no IsRequired, so whether it is required follows the
            // nullability of its id property.
            modelBuilder.Entity<RelationDescriptor>().HasOne(o => o.DetailIndexInstance)
                .WithMany().HasForeignKey(fk => fk.DetailIndexObjectId).HasPrincipalKey(pk => pk.ObjectId);
            // Two relationships point at the table descriptor type, one for detail and one for
            // master. They stay distinct only because each names its own foreign key. Neither adds
            // a collection on the table side.
            modelBuilder.Entity<RelationDescriptor>().HasOne(o => o.DetailTableInstance)
                .WithMany().HasForeignKey(fk => fk.DetailTableObjectId).HasPrincipalKey(pk => pk.ObjectId);
            modelBuilder.Entity<RelationDescriptor>().HasOne(o => o.MasterIndexInstance)
                .WithMany().HasForeignKey(fk => fk.MasterIndexObjectId).HasPrincipalKey(pk => pk.ObjectId);
            modelBuilder.Entity<RelationDescriptor>().HasOne(o => o.MasterTableInstance)
                .WithMany().HasForeignKey(fk => fk.MasterTableObjectId).HasPrincipalKey(pk => pk.ObjectId);
            // Title translations use the same ReferenceObjectId-to-ObjectId matching as the other
            // descriptors. The principal key defaults to ObjectId.
            modelBuilder.Entity<RelationDescriptor>().HasMany(m => m.TitleTranslationInstances)
                .WithOne().HasForeignKey(fk => fk.ReferenceObjectId).IsRequired(false);

            modelBuilder.Entity<RelationDescriptor>().Ignore(p => p.IsEntryTracked);
            modelBuilder.Entity<RelationDescriptor>().Ignore(p => p.IsModified);
            modelBuilder.Entity<RelationDescriptor>().Ignore(p => p.Creator);
            modelBuilder.Entity<RelationDescriptor>().Ignore(p => p.Modifier);
            // Name and TitleObjectId are excluded, so unlike the other entities in this method, a
            // relation descriptor persists no name and no title id.
            modelBuilder.Entity<RelationDescriptor>().Ignore(p => p.Name);
            modelBuilder.Entity<RelationDescriptor>().Ignore(i => i.Title);
            modelBuilder.Entity<RelationDescriptor>().Ignore(i => i.TitleObjectId);
            modelBuilder.Entity<RelationDescriptor>().Ignore(p => p.Properties);
            modelBuilder.Entity<RelationDescriptor>().Ignore(p => p.PropertyGroupInstance);
            modelBuilder.Entity<RelationDescriptor>().Ignore(p => p.PropertyGroup);
            // Only the Instance navigations are mapped. DetailIndex, DetailTable, MasterIndex and
            // MasterTable are left for EF Core to skip, and removing these lines would expose them
            // to convention-based mapping.
            modelBuilder.Entity<RelationDescriptor>().Ignore(i => i.DetailIndex);
            modelBuilder.Entity<RelationDescriptor>().Ignore(i => i.DetailTable);
            modelBuilder.Entity<RelationDescriptor>().Ignore(i => i.MasterIndex);
            modelBuilder.Entity<RelationDescriptor>().Ignore(i => i.MasterTable);

            // PersistedVariable entity...

            modelBuilder.Entity<PersistedVariable>().ToTable("PersistedVariables", "org");
            // A persisted variable keeps its text form in one column and its entries in
            // PersistedVariableValues rows, linked by OwnerObjectId.
            modelBuilder.Entity<PersistedVariable>().HasKey(p => p.ObjectId);
            modelBuilder.Entity<PersistedVariable>().Property(p => p.ObjectId).HasField("_objectId");
            modelBuilder.Entity<PersistedVariable>().Property(p => p.UniqueId).HasField("_uniqueId").ValueGeneratedOnAddOrUpdate();
            modelBuilder.Entity<PersistedVariable>().Property(p => p.Name).HasField("_name");
            modelBuilder.Entity<PersistedVariable>().Property(p => p.CreatedByObjectId).HasField("_createdByObjectId").HasColumnName("CreatedBy");
            modelBuilder.Entity<PersistedVariable>().Property(p => p.CreatedOn).HasField("_createdOn");
            modelBuilder.Entity<PersistedVariable>().Property(p => p.ModifiedByObjectId).HasField("_modifiedByObjectId").HasColumnName("ModifiedBy");
            modelBuilder.Entity<PersistedVariable>().Property(p => p.ModifiedOn).HasField("_modifiedOn");
            modelBuilder.Entity<PersistedVariable>().Property(p => p.ArraySeparator).HasField("_arraySeparator");
            modelBuilder.Entity<PersistedVariable>().Property(p => p.Comment).HasField("_comment");
            modelBuilder.Entity<PersistedVariable>().Property(p => p.Expression).HasField("_expression");
            modelBuilder.Entity<PersistedVariable>().Property(p => p.IsArray).HasField("_isArray");
            // Options is stored through a 16-bit integer conversion.
            modelBuilder.Entity<PersistedVariable>().Property(p => p.Options).HasField("_options").HasConversion<Int16>();
            // ValueAsText is stored in a column named ValueAsString. That column name differs from
            // PersistedVariableValue's ValueAsString property, which is stored in StringValue, so
            // raw SQL must not confuse the two.
            modelBuilder.Entity<PersistedVariable>().Property(p => p.ValueAsText).HasField("_valueAsText").HasColumnName("ValueAsString");
            modelBuilder.Entity<PersistedVariable>().Property(p => p.ValueType).HasField("_valueType").HasConversion<Int16>();

            // Value entries are matched by comparing their OwnerObjectId to the variable's
            // ObjectId. For example, entries with OwnerObjectId 7 load under the variable with
            // ObjectId 7. WithOne() has no argument and the value block ignores Owner, so EF Core
            // never sets the owner reference on a loaded entry. IsRequired(false) makes the link
            // optional.
            modelBuilder.Entity<PersistedVariable>().HasMany(m => m.ValueEntries)
                .WithOne().HasForeignKey(fk => fk.OwnerObjectId).HasPrincipalKey(pk => pk.ObjectId)
                .IsRequired(false);

            modelBuilder.Entity<PersistedVariable>().HasOne(o => o.PropertyGroupInstance)
                .WithMany().HasPrincipalKey(pk => pk.ObjectId).HasForeignKey(fk => fk.ObjectId).IsRequired(false);

            // The column holds the type's FullName, not its assembly-qualified name. On read,
            // Type.GetType resolves the name; for example, "System.Int32" reads back as the Int32
            // type. Type.GetType returns null rather than throwing when it cannot resolve a name,
            // and a name without assembly qualification resolves only for a limited set of
            // assemblies. EF Core does not call converters for null, so a null SystemType is
            // stored as null.
            modelBuilder.Entity<PersistedVariable>().Property(p => p.SystemType)
                .HasField("_systemType").HasConversion(p => p.FullName,
                    r => Type.GetType(r));
            // CountValues, ValueAsArray and Value are not columns. A variable's value is persisted
            // only through ValueAsText and the ValueEntries rows.
            modelBuilder.Entity<PersistedVariable>().Ignore(i => i.CountValues);
            modelBuilder.Entity<PersistedVariable>().Ignore(p => p.IsEntryTracked);
            modelBuilder.Entity<PersistedVariable>().Ignore(p => p.IsModified);
            modelBuilder.Entity<PersistedVariable>().Ignore(p => p.Creator);
            modelBuilder.Entity<PersistedVariable>().Ignore(p => p.Modifier);
            modelBuilder.Entity<PersistedVariable>().Ignore(i => i.Properties);
            modelBuilder.Entity<PersistedVariable>().Ignore(p => p.PropertyGroup);
            modelBuilder.Entity<PersistedVariable>().Ignore(i => i.Table);
            modelBuilder.Entity<PersistedVariable>().Ignore(i => i.ValueAsArray);
            modelBuilder.Entity<PersistedVariable>().Ignore(p => p.Value);

            // PersistedVariableValue entity...

            modelBuilder.Entity<PersistedVariableValue>().ToTable("PersistedVariableValues", "org");
            // Value rows map no audit columns and no name. Each row carries its owner id, its
            // position, and one column for each value type.
            modelBuilder.Entity<PersistedVariableValue>().HasKey(p => p.ObjectId);
            modelBuilder.Entity<PersistedVariableValue>().Property(p => p.ObjectId).HasField("_objectId");
            modelBuilder.Entity<PersistedVariableValue>().Property(p => p.UniqueId).HasField("_uniqueId").ValueGeneratedOnAddOrUpdate();
            modelBuilder.Entity<PersistedVariableValue>().Property(p => p.OwnerObjectId).HasField("_ownerObjectId");
            modelBuilder.Entity<PersistedVariableValue>().Property(p => p.Position).HasField("_position");
            // Each typed value has its own renamed column: ValueAsBool in BoolValue,
            // ValueAsDateTime in DateTimeValue, ValueAsDecimal in DecimalValue, ValueAsDouble in
            // FloatValue, ValueAsLong in LongValue and ValueAsString in StringValue.
            modelBuilder.Entity<PersistedVariableValue>().Property(p => p.ValueAsBool).HasField("_valueAsBool").HasColumnName("BoolValue");
            modelBuilder.Entity<PersistedVariableValue>().Property(p => p.ValueAsDateTime).HasField("_valueAsDateTime").HasColumnName("DateTimeValue");
            modelBuilder.Entity<PersistedVariableValue>().Property(p => p.ValueAsDecimal).HasField("_valueAsDecimal").HasColumnName("DecimalValue");
            modelBuilder.Entity<PersistedVariableValue>().Property(p => p.ValueAsDouble).HasField("_valueAsDouble").HasColumnName("FloatValue");
            modelBuilder.Entity<PersistedVariableValue>().Property(p => p.ValueAsLong).HasField("_valueAsLong").HasColumnName("LongValue");
            modelBuilder.Entity<PersistedVariableValue>().Property(p => p.ValueAsString).HasField("_valueAsString").HasColumnName("StringValue");

            // Owner is not a navigation and Value is not a column, so a loaded entry has only its
            // typed fields and OwnerObjectId filled by EF Core.
            modelBuilder.Entity<PersistedVariableValue>().Ignore(i => i.Owner);
            modelBuilder.Entity<PersistedVariableValue>().Ignore(i => i.Value);

            // CustomFunction entity...

            modelBuilder.Entity<CustomFunction>().ToTable("CustomFunctions", "org");
            // Custom functions store their argument list as a single value in the Arguments
            // column, along with the expression, return type and audit columns.
            modelBuilder.Entity<CustomFunction>().HasKey(p => p.ObjectId);
            modelBuilder.Entity<CustomFunction>().Property(p => p.ObjectId).HasField("_objectId");
            modelBuilder.Entity<CustomFunction>().Property(p => p.UniqueId).HasField("_uniqueId").ValueGeneratedOnAddOrUpdate();
            modelBuilder.Entity<CustomFunction>().Property(p => p.Name).HasField("_name");
            modelBuilder.Entity<CustomFunction>().Property(p => p.CreatedByObjectId).HasField("_createdByObjectId").HasColumnName("CreatedBy");
            modelBuilder.Entity<CustomFunction>().Property(p => p.CreatedOn).HasField("_createdOn");
            modelBuilder.Entity<CustomFunction>().Property(p => p.ModifiedByObjectId).HasField("_modifiedByObjectId").HasColumnName("ModifiedBy");
            modelBuilder.Entity<CustomFunction>().Property(p => p.ModifiedOn).HasField("_modifiedOn");
            // The Arguments column is fed by ArgumentsValue, not by the Arguments property.
            // Removing the Ignore on Arguments below would make EF Core try to map that property
            // by convention to a column with the same name.
            modelBuilder.Entity<CustomFunction>().Property(p => p.ArgumentsValue).HasField("_argumentsValue").HasColumnName("Arguments");
            modelBuilder.Entity<CustomFunction>().Property(p => p.Comment).HasField("_comment");
            modelBuilder.Entity<CustomFunction>().Property(p => p.Expression).HasField("_expression");
            // ReturnType is stored through a 16-bit integer conversion.
            modelBuilder.Entity<CustomFunction>().Property(p => p.ReturnType).HasField("_returnType").HasConversion<Int16>();

            // This is the shared-key property-group link: the function's ObjectId is matched to a
            // group with an equal ObjectId.
            modelBuilder.Entity<CustomFunction>().HasOne(o => o.PropertyGroupInstance)
                .WithMany().HasPrincipalKey(pk => pk.ObjectId).HasForeignKey(fk => fk.ObjectId).IsRequired(false);

            modelBuilder.Entity<CustomFunction>().Ignore(p => p.Arguments);
            modelBuilder.Entity<CustomFunction>().Ignore(p => p.ArgumentTypes);
            modelBuilder.Entity<CustomFunction>().Ignore(p => p.IsEntryTracked);
            modelBuilder.Entity<CustomFunction>().Ignore(p => p.IsModified);
            modelBuilder.Entity<CustomFunction>().Ignore(p => p.Creator);
            modelBuilder.Entity<CustomFunction>().Ignore(p => p.Modifier);
            modelBuilder.Entity<CustomFunction>().Ignore(i => i.Properties);
            modelBuilder.Entity<CustomFunction>().Ignore(p => p.PropertyGroup);

            // BinaryObject entity...

            modelBuilder.Entity<BinaryObject>().ToTable("BinaryObjects", "org");
            // BinaryObject configures no property-group relationship and excludes PropertyGroup.
            // Its only mapped relationship is the title translations.
            modelBuilder.Entity<BinaryObject>().HasKey(p => p.ObjectId);
            modelBuilder.Entity<BinaryObject>().Property(p => p.ObjectId).HasField("_objectId");
            modelBuilder.Entity<BinaryObject>().Property(p => p.UniqueId).HasField("_uniqueId").ValueGeneratedOnAddOrUpdate();
            modelBuilder.Entity<BinaryObject>().Property(p => p.Name).HasField("_name");
            modelBuilder.Entity<BinaryObject>().Property(p => p.CreatedByObjectId).HasField("_createdByObjectId").HasColumnName("CreatedBy");
            modelBuilder.Entity<BinaryObject>().Property(p => p.CreatedOn).HasField("_createdOn");
            modelBuilder.Entity<BinaryObject>().Property(p => p.ModifiedByObjectId).HasField("_modifiedByObjectId").HasColumnName("ModifiedBy");
            modelBuilder.Entity<BinaryObject>().Property(p => p.ModifiedOn).HasField("_modifiedOn");
            modelBuilder.Entity<BinaryObject>().Property(p => p.Comment).HasField("_comment");
            modelBuilder.Entity<BinaryObject>().Property(p => p.IsString).HasField("_isString");
            modelBuilder.Entity<BinaryObject>().Property(p => p.Length).HasField("_length");
            modelBuilder.Entity<BinaryObject>().Property(p => p.StaticTitle).HasField("_staticTitle");
            modelBuilder.Entity<BinaryObject>().Property(p => p.TitleExpression).HasField("_titleExpression");
            // Only the read and write permission ids are stored. The ReadPermission and
            // WritePermission members are excluded below, so EF Core never loads them.
            modelBuilder.Entity<BinaryObject>().Property(p => p.ReadPermissionObjectId).HasField("_readPermissionObjectId");
            modelBuilder.Entity<BinaryObject>().Property(p => p.WritePermissionObjectId).HasField("_writePermissionObjectId");

            // The principal key defaults to ObjectId, so translations are matched on
            // ReferenceObjectId equal to the binary object's ObjectId.
            modelBuilder.Entity<BinaryObject>().HasMany(m => m.TitleTranslationInstances)
                .WithOne().HasForeignKey(fk => fk.ReferenceObjectId).IsRequired(false);

            modelBuilder.Entity<BinaryObject>().Ignore(p => p.IsEntryTracked);
            modelBuilder.Entity<BinaryObject>().Ignore(p => p.IsModified);
            modelBuilder.Entity<BinaryObject>().Ignore(p => p.Creator);
            modelBuilder.Entity<BinaryObject>().Ignore(p => p.Modifier);
            modelBuilder.Entity<BinaryObject>().Ignore(i => i.Properties);
            modelBuilder.Entity<BinaryObject>().Ignore(p => p.PropertyGroup);
            modelBuilder.Entity<BinaryObject>().Ignore(p => p.ReadPermission);
            modelBuilder.Entity<BinaryObject>().Ignore(p => p.WritePermission);
            modelBuilder.Entity<BinaryObject>().Ignore(p => p.Title);

            // Tenant entity...

            modelBuilder.Entity<Tenant>().ToTable("Tenants", "org");
            // A tenant stores its name expression, permission id and cookie. Its permission
            // object, master tenant id and title id are excluded below.
            modelBuilder.Entity<Tenant>().HasKey(k => k.ObjectId);
            modelBuilder.Entity<Tenant>().Property(p => p.ObjectId).HasField("_objectId");
            modelBuilder.Entity<Tenant>().Property(p => p.UniqueId).HasField("_uniqueId").ValueGeneratedOnAddOrUpdate();
            modelBuilder.Entity<Tenant>().Property(p => p.Name).HasField("_name");
            modelBuilder.Entity<Tenant>().Property(p => p.CreatedByObjectId).HasField("_createdByObjectId").HasColumnName("CreatedBy");
            // In this block and the three that follow, CreatedOn is also marked as store-generated
            // on insert and update. EF Core therefore reads it back after every save for tenants,
            // user mark expressions, sum expressions and user marks. The earlier blocks instead
            // send the CreatedOn value held in code.
            modelBuilder.Entity<Tenant>().Property(p => p.CreatedOn).HasField("_createdOn").ValueGeneratedOnAddOrUpdate();
            modelBuilder.Entity<Tenant>().Property(p => p.ModifiedByObjectId).HasField("_modifiedByObjectId").HasColumnName("ModifiedBy");
            modelBuilder.Entity<Tenant>().Property(p => p.ModifiedOn).HasField("_modifiedOn");
            modelBuilder.Entity<Tenant>().Property(p => p.IsBuiltIn).HasField("_isBuiltIn");
            modelBuilder.Entity<Tenant>().Property(p => p.NameExpression).HasField("_nameExpression");
            modelBuilder.Entity<Tenant>().Property(p => p.PermissionObjectId).HasField("_permissionObjectId");
            // SqlCookie is stored in a column named Cookie.
            modelBuilder.Entity<Tenant>().Property(p => p.SqlCookie).HasField("_sqlCookie").HasColumnName("Cookie");

            modelBuilder.Entity<Tenant>().HasOne(o => o.PropertyGroupInstance)
                .WithMany().HasPrincipalKey(pk => pk.ObjectId).HasForeignKey(fk => fk.ObjectId).IsRequired(false);

            modelBuilder.Entity<Tenant>().HasMany(m => m.TitleTranslationInstances)
                .WithOne().HasForeignKey(fk => fk.ReferenceObjectId).HasPrincipalKey(pk => pk.ObjectId)
                .IsRequired(false);

            modelBuilder.Entity<Tenant>().Ignore(p => p.DisplayName);
            modelBuilder.Entity<Tenant>().Ignore(p => p.IsEntryTracked);
            modelBuilder.Entity<Tenant>().Ignore(p => p.IsModified);
            modelBuilder.Entity<Tenant>().Ignore(p => p.Creator);
            // MasterTenantObjectId is excluded, so the Tenants table has no column for it and EF
            // Core never loads it.
            modelBuilder.Entity<Tenant>().Ignore(p => p.MasterTenantObjectId);
            modelBuilder.Entity<Tenant>().Ignore(p => p.Modifier);
            // Only PermissionObjectId is persisted. Permission and PermissionInstance are
            // excluded, so EF Core resolves no permission navigation for a tenant.
            modelBuilder.Entity<Tenant>().Ignore(p => p.Permission);
            modelBuilder.Entity<Tenant>().Ignore(p => p.PermissionInstance);
            modelBuilder.Entity<Tenant>().Ignore(p => p.Properties);
            modelBuilder.Entity<Tenant>().Ignore(p => p.PropertyGroup);
            modelBuilder.Entity<Tenant>().Ignore(p => p.Title);
            modelBuilder.Entity<Tenant>().Ignore(p => p.TitleObjectId);

            // UserMarkExpression entity...

            modelBuilder.Entity<UserMarkExpression>().ToTable("UserMarkExpressions", "org");
            // A user mark expression stores its expression, position, table id and title settings.
            // Its CreatedOn follows the store-generated rule described in the Tenant block.
            modelBuilder.Entity<UserMarkExpression>().HasKey(k => k.ObjectId);
            modelBuilder.Entity<UserMarkExpression>().Property(p => p.ObjectId).HasField("_objectId");
            modelBuilder.Entity<UserMarkExpression>().Property(p => p.UniqueId).HasField("_uniqueId").ValueGeneratedOnAddOrUpdate();
            modelBuilder.Entity<UserMarkExpression>().Property(p => p.Name).HasField("_name");
            modelBuilder.Entity<UserMarkExpression>().Property(p => p.CreatedByObjectId).HasField("_createdByObjectId").HasColumnName("CreatedBy");
            modelBuilder.Entity<UserMarkExpression>().Property(p => p.CreatedOn).HasField("_createdOn").ValueGeneratedOnAddOrUpdate();
            modelBuilder.Entity<UserMarkExpression>().Property(p => p.ModifiedByObjectId).HasField("_modifiedByObjectId").HasColumnName("ModifiedBy");
            modelBuilder.Entity<UserMarkExpression>().Property(p => p.ModifiedOn).HasField("_modifiedOn");
            modelBuilder.Entity<UserMarkExpression>().Property(p => p.Expression).HasField("_expression");
            modelBuilder.Entity<UserMarkExpression>().Property(p => p.Position).HasField("_position");
            modelBuilder.Entity<UserMarkExpression>().Property(p => p.StaticTitle).HasField("_staticTitle");
            // TableObjectId is a plain column. MarkingTable is excluded below, so EF Core
            // configures no navigation from a user mark expression to its table.
            modelBuilder.Entity<UserMarkExpression>().Property(p => p.TableObjectId).HasField("_tableObjectId");
            modelBuilder.Entity<UserMarkExpression>().Property(p => p.TitleExpression).HasField("_titleExpression");
            modelBuilder.Entity<UserMarkExpression>().Property(p => p.TitleObjectId).HasField("_titleObjectId");

            modelBuilder.Entity<UserMarkExpression>().HasOne(o => o.PropertyGroupInstance)
                .WithMany().HasPrincipalKey(pk => pk.ObjectId).HasForeignKey(fk => fk.ObjectId).IsRequired(false);

            // Title translations are matched on ReferenceObjectId against this entity's ObjectId,
            // with the principal key named explicitly.
            modelBuilder.Entity<UserMarkExpression>().HasMany(m => m.TitleTranslationInstances)
                .WithOne().HasForeignKey(fk => fk.ReferenceObjectId).HasPrincipalKey(pk => pk.ObjectId)
                .IsRequired(false);

            modelBuilder.Entity<UserMarkExpression>().Ignore(i => i.Creator);
            modelBuilder.Entity<UserMarkExpression>().Ignore(i => i.IsEntryTracked);
            modelBuilder.Entity<UserMarkExpression>().Ignore(i => i.IsModified);
            modelBuilder.Entity<UserMarkExpression>().Ignore(i => i.MarkingTable);
            modelBuilder.Entity<UserMarkExpression>().Ignore(i => i.Modifier);
            modelBuilder.Entity<UserMarkExpression>().Ignore(i => i.Properties);
            modelBuilder.Entity<UserMarkExpression>().Ignore(i => i.PropertyGroup);
            modelBuilder.Entity<UserMarkExpression>().Ignore(i => i.Title);

            // SumExpression entity...

            modelBuilder.Entity<SumExpression>().ToTable("SumExpressions", "org");
            // A sum expression stores its condition, expression, group-by expression, table id and
            // title settings. Its CreatedOn follows the same store-generated rule as the Tenant
            // block.
            modelBuilder.Entity<SumExpression>().HasKey(k => k.ObjectId);
            modelBuilder.Entity<SumExpression>().Property(p => p.ObjectId).HasField("_objectId");
            modelBuilder.Entity<SumExpression>().Property(p => p.UniqueId).HasField("_uniqueId").ValueGeneratedOnAddOrUpdate();
            modelBuilder.Entity<SumExpression>().Property(p => p.Name).HasField("_name");
            modelBuilder.Entity<SumExpression>().Property(p => p.CreatedByObjectId).HasField("_createdByObjectId").HasColumnName("CreatedBy");
            modelBuilder.Entity<SumExpression>().Property(p => p.CreatedOn).HasField("_createdOn").ValueGeneratedOnAddOrUpdate();
            modelBuilder.Entity<SumExpression>().Property(p => p.ModifiedByObjectId).HasField("_modifiedByObjectId").HasColumnName("ModifiedBy");
            modelBuilder.Entity<SumExpression>().Property(p => p.ModifiedOn).HasField("_modifiedOn");
            modelBuilder.Entity<SumExpression>().Property(p => p.ConditionExpression).HasField("_conditionExpression");
            modelBuilder.Entity<SumExpression>().Property(p => p.Expression).HasField("_expression");
            modelBuilder.Entity<SumExpression>().Property(p => p.GroupByExpression).HasField("_groupByExpression");
            modelBuilder.Entity<SumExpression>().Property(p => p.StaticTitle).HasField("_staticTitle");
            modelBuilder.Entity<SumExpression>().Property(p => p.TableObjectId).HasField("_tableObjectId");
            modelBuilder.Entity<SumExpression>().Property(p => p.TitleExpression).HasField("_titleExpression");
            modelBuilder.Entity<SumExpression>().Property(p => p.TitleObjectId).HasField("_titleObjectId");

            // This is the shared-key property-group link: the sum expression's ObjectId is matched
            // to a group with an equal ObjectId.
            modelBuilder.Entity<SumExpression>().HasOne(o => o.PropertyGroupInstance)
                .WithMany().HasPrincipalKey(pk => pk.ObjectId).HasForeignKey(fk => fk.ObjectId).IsRequired(false);

            modelBuilder.Entity<SumExpression>().HasMany(m => m.TitleTranslationInstances)
                .WithOne().HasForeignKey(fk => fk.ReferenceObjectId).HasPrincipalKey(pk => pk.ObjectId)
                .IsRequired(false);

            // Options is excluded here, whereas PersistedVariable stores its Options, so a sum
            // expression's options are never saved to or loaded from the SumExpressions table.
            modelBuilder.Entity<SumExpression>().Ignore(i => i.Options); 
            modelBuilder.Entity<SumExpression>().Ignore(i => i.Creator); 
            modelBuilder.Entity<SumExpression>().Ignore(i => i.IsEntryTracked);
            modelBuilder.Entity<SumExpression>().Ignore(i => i.IsModified);
            // Table is excluded, so only the TableObjectId column links a sum expression to its
            // table.
            modelBuilder.Entity<SumExpression>().Ignore(i => i.Table);
            modelBuilder.Entity<SumExpression>().Ignore(i => i.Modifier); 
            modelBuilder.Entity<SumExpression>().Ignore(i => i.Properties);
            modelBuilder.Entity<SumExpression>().Ignore(i => i.PropertyGroup);
            modelBuilder.Entity<SumExpression>().Ignore(i => i.Title);

            // UserMark entity...

            modelBuilder.Entity<UserMark>().ToTable("UserMarks", "org");
            // A user mark stores its name, table id and title settings. Its CreatedOn follows the
            // same store-generated rule as the Tenant block.
            modelBuilder.Entity<UserMark>().HasKey(k => k.ObjectId);
            modelBuilder.Entity<UserMark>().Property(p => p.ObjectId).HasField("_objectId");
            modelBuilder.Entity<UserMark>().Property(p => p.UniqueId).HasField("_uniqueId").ValueGeneratedOnAddOrUpdate();
            modelBuilder.Entity<UserMark>().Property(p => p.Name).HasField("_name");
            modelBuilder.Entity<UserMark>().Property(p => p.CreatedByObjectId).HasField("_createdByObjectId").HasColumnName("CreatedBy");
            modelBuilder.Entity<UserMark>().Property(p => p.CreatedOn).HasField("_createdOn").ValueGeneratedOnAddOrUpdate();
            modelBuilder.Entity<UserMark>().Property(p => p.ModifiedByObjectId).HasField("_modifiedByObjectId").HasColumnName("ModifiedBy");
            modelBuilder.Entity<UserMark>().Property(p => p.ModifiedOn).HasField("_modifiedOn");
            modelBuilder.Entity<UserMark>().Property(p => p.StaticTitle).HasField("_staticTitle");
            modelBuilder.Entity<UserMark>().Property(p => p.TableObjectId).HasField("_tableObjectId");
            modelBuilder.Entity<UserMark>().Property(p => p.TitleExpression).HasField("_titleExpression");
            modelBuilder.Entity<UserMark>().Property(p => p.TitleObjectId).HasField("_titleObjectId");

            modelBuilder.Entity<UserMark>().HasOne(o => o.PropertyGroupInstance)
                .WithMany().HasPrincipalKey(pk => pk.ObjectId).HasForeignKey(fk => fk.ObjectId).IsRequired(false);

            // Title translations for user marks use the same ReferenceObjectId-to-ObjectId
            // matching, with the principal key named explicitly.
            modelBuilder.Entity<UserMark>().HasMany(m => m.TitleTranslationInstances)
                .WithOne().HasForeignKey(fk => fk.ReferenceObjectId).HasPrincipalKey(pk => pk.ObjectId)
                .IsRequired(false);

            modelBuilder.Entity<UserMark>().Ignore(i => i.Creator);
            modelBuilder.Entity<UserMark>().Ignore(i => i.IsEntryTracked); 
            modelBuilder.Entity<UserMark>().Ignore(i => i.IsModified);
            // Table is excluded, so EF Core sets no table navigation on a loaded user mark. Only
            // TableObjectId is stored.
            modelBuilder.Entity<UserMark>().Ignore(i => i.Table); 

            // MarkedRecords is excluded, so the marked records are not columns of UserMarks and EF
            // Core never loads them with a user mark.
            modelBuilder.Entity<UserMark>().Ignore(i => i.MarkedRecords);
            modelBuilder.Entity<UserMark>().Ignore(i => i.Modifier);
            modelBuilder.Entity<UserMark>().Ignore(i => i.Properties);
            modelBuilder.Entity<UserMark>().Ignore(i => i.PropertyGroup); 
            modelBuilder.Entity<UserMark>().Ignore(i => i.Title);
        }
    }
}
