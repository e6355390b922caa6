/*
 * Entity Framework 6 context over the org schema, used to read and store metadata such as table,
 * field and index descriptors, tenants, access vectors and user marks. Most reads run stored
 * procedures as raw commands on the context's own connection and turn the rows into entities with
 * ObjectContext.Translate or DbSetExtensions. Each of these methods opens the connection only if
 * it found it closed and closes it again afterwards, and it joins any transaction started through
 * BeginTransaction. Once MetadataContext is assigned, every entity that EF materializes receives
 * it through a MetadataInstance property. The lifetime scope taken from the IMetadataContext
 * service is cached on first use and disposed with this context.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data.Entity;
using System.Data.Entity.Core.Objects;
using System.Data.Entity.Infrastructure;
using System.Data.Entity.Infrastructure.Annotations;
using System.Data.Entity.ModelConfiguration.Conventions;
using System.Data.Entity.Validation;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;
using log4net;
using Autofac;
using braraVio.Data.Contracts;
using braraVio.Data.Common.Entity;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Public;
using braraVio.Common.ComponentModel;
using braraVio.Common.Data.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Extensions;
using braraVio.Data.Settings;
using braraVio.Data.Shared;
using DataProperty = braraVio.Data.Common.Entity.DataProperty;

namespace braraVio.Metadata.Entity
{
    public class DataContext : DataContextBase, IOrgDataContext
    {
        /// <summary>
        /// Used only for the debug message written when the model is built.
        /// </summary>
        private static readonly ILog _logger = typeof(DataContext).Logger();



        /// <summary>
        /// Each constructor sets the null initializer, so EF never creates, checks or migrates the
        /// database and the org schema must already exist. This is the only string-based
        /// constructor that attaches the materialization handler.
        /// </summary>
        public DataContext(string connectionString) : base(connectionString)
        {
            Database.SetInitializer<DataContext>(new NullDatabaseInitializer<DataContext>());

            ((IObjectContextAdapter) this).ObjectContext.ObjectMaterialized +=
                ObjectContextOnObjectMaterialized;
        }  
        
        /// <summary>
        /// Chains to the connection-string constructor, which already attaches
        /// ObjectContextOnObjectMaterialized, so the handler is attached once for this path.
        /// </summary>
        public DataContext(IContextReference context)
            : this(context.ConnectionString)
        {
            Database.SetInitializer<DataContext>(new NullDatabaseInitializer<DataContext>());
        }


        /// <summary>
        /// Wraps an existing ObjectContext and attaches the materialization handler to it, as the
        /// string constructor does.
        /// </summary>
        public DataContext(ObjectContext context, bool ownsContext) : base(context, ownsContext)
        {
            Database.SetInitializer<DataContext>(new NullDatabaseInitializer<DataContext>());
            ((IObjectContextAdapter)this).ObjectContext.ObjectMaterialized +=
                ObjectContextOnObjectMaterialized;
        }

        /// <summary>
        /// Runs after EF builds each entity from a row. It does nothing while MetadataContext is
        /// null, so entities loaded before that property is assigned keep an unset
        /// MetadataInstance.
        /// </summary>
        private void ObjectContextOnObjectMaterialized(object sender, System.Data.Entity.Core.Objects.ObjectMaterializedEventArgs e)
        {
            if (MetadataContext == null)
                return;

            // The lookup includes non-public members, so a private MetadataInstance setter is also
            // filled. Entity types without such a property are left unchanged.
            var p = e.Entity.GetType().GetProperty("MetadataInstance",
                BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic);

            if (p != null)
                p.SetValue(e.Entity, MetadataContext);
        }

        /// <summary>
        /// Lazy: the first read resolves IMetadataContext from ComponentFactory and caches that
        /// service's Scope in _scope. The direct cast means the resolved service must implement
        /// IContextBase, or an InvalidCastException is thrown.
        /// </summary>
        protected override ILifetimeScope Scope 
        {
            get
            {
                return _scope ?? (_scope = ((IContextBase)ComponentFactory
                .GetService<IMetadataContext>()).Scope);

            }
        }

        public DbSet<AccessVector> AccessVectors { get; set; }
        public DbSet<BinaryObject> BinaryObjects { get; set; }
        public DbSet<CustomFunction> CustomFunctions { get; set; }
        public DbSet<FieldDescriptor> FieldDescriptors { get; set; }
        public DbSet<OrgImage> Images { get; set; }
        public DbSet<IndexDescriptor> IndexDescriptors { get; set; }

        /// <summary>
        /// Enumerating this runs a new query over the whole IndexDescriptors set each time; nothing
        /// is cached here.
        /// </summary>
        public IEnumerable<IIndexDescriptor> IndexDescriptorCollection => IndexDescriptors.Cast<IIndexDescriptor>();
        
        public IMetadataContext MetadataContext { get; set; }

        /// <summary>
        /// Explicit interface member that forwards to the base Properties set, so callers through
        /// IOrgDataContext and the base class share one DbSet.
        /// </summary>
        DbSet<DataProperty> IOrgDataContext.Properties
        {
            get => base.Properties;
            set => base.Properties = value;
        }

        /// <summary>
        /// Forwards to DbContext validation, which checks the tracked added and modified entities
        /// without saving anything.
        /// </summary>
        IEnumerable<DbEntityValidationResult> IOrgDataContext.GetValidationErrors()
        {
            return base.GetValidationErrors();
        }

        public DbSet<PersistedVariable> PersistedVariables { get; set; }

        public DbSet<OrgDataProperties> PropertyGroups { get; set; }

       

        public DbSet<RelationDescriptor> RelationDescriptors { get; set; }

        public DbSet<OrgSetting> Settings { get; set; }
        public DbSet<SumExpression> SumExpressions { get; set; }
        public DbSet<TableDescriptor> TableDescriptors { get; set; }
        public DbSet<Tenant> Tenants { get; set; }
        public DbSet<TenantPermission> TenantPermissions { get; set; }
        public DbSet<TenantReference> TenantReferences { get; set; }

        public DbSet<Translation> Translations { get; set; }

        public DbSet<UserMark> UserMarks { get; set; }
        public DbSet<UserMarkEntry> UserMarkEntities { get; set; }
        public DbSet<UserMarkExpression> UserMarkExpressions { get; set; }


        #region Local functions for the metadata layer

        /// <summary>
        /// Get several relevant data for the given reference object (Could be a table)
        /// </summary>
        /// <param name="referenceObjectId">Any object, that might be accessed</param>
        /// <returns>A collection of <see cref="IOrgAccessKey"/></returns>
        public IEnumerable<IOrgAccessKey> GetAccessTrusteesFor(Guid referenceObjectId)
        {
            // Records whether the connection was closed on entry, so the finally block closes only
            // a connection this method opened. One left open by the caller, for example during a
            // transaction, stays open.
            var wasClosed = Database.Connection.State == System.Data.ConnectionState.Closed;
            try
            {
                using (var command = Database.Connection.CreateCommand())
                {
                    command.CommandType = System.Data.CommandType.StoredProcedure;
                    command.CommandText = "[org].[spGetAccessTrusteesFor]";
                    // SqlClient rejects a command on a connection with a pending local transaction
                    // unless the command is enlisted in it; this is null when no transaction is
                    // active.
                    command.Transaction = Database.CurrentTransaction?.UnderlyingTransaction;
                    command.Parameters.Add(new System.Data.SqlClient.SqlParameter("@referenceObjectId", referenceObjectId));
                    if(wasClosed)
                        Database.Connection.Open();
                    using (var reader = command.ExecuteReader())
                    {
                        // ToList reads every row while the reader is still open. A lazy sequence
                        // would be enumerated only after the reader is disposed and the connection
                        // closed in finally.
                        return ((IObjectContextAdapter) this).ObjectContext.Translate<OrgAccessKey>(reader).ToList();
                    }
                }
            }
            finally
            {
                if (wasClosed)
                    Database.Connection.Close();
            }
        }

        /// <summary>
        /// Async form of GetAccessTrusteesFor. The command is created before the try block, so the
        /// connection is opened and closed only inside it.
        /// </summary>
        public async Task<IEnumerable<IOrgAccessKey>> GetAccessTrusteesForAsync(Guid referenceObjectId)
        {
            var closeOnExit = Database.Connection.State == System.Data.ConnectionState.Closed;
            using (var command = Database.Connection.CreateCommand())
            {
                command.CommandType = System.Data.CommandType.StoredProcedure;
                command.CommandText = "[org].[spGetAccessTrusteesFor]";
                command.Transaction = Database.CurrentTransaction?.UnderlyingTransaction;
                command.Parameters.Add(new System.Data.SqlClient.SqlParameter()
                    { ParameterName = "@referenceObjectId", Value = referenceObjectId });
                try
                {
                    if (closeOnExit)
                        await Database.Connection.OpenAsync();

                    using (var reader = await command.ExecuteReaderAsync())
                    {
                        return ((IObjectContextAdapter)this).ObjectContext.Translate<OrgAccessKey>(reader).ToList();
                    }
                }
                finally
                {
                    if (closeOnExit) Database.Connection.Close();
                }
            }
        }


        /// <summary>
        /// Unlike the other readers this one uses a LINQ query on AccessVectors rather than a
        /// stored procedure. It opens the connection itself so that the query and the ToList run on
        /// an open connection, then restores the closed state.
        /// </summary>
        public IEnumerable<IAccessVector> GetAccessVectors(Guid entityObjectId)
        {
            var wasClosed = Database.Connection.State == System.Data.ConnectionState.Closed;
            try
            {
                if (wasClosed)
                    Database.Connection.Open();

                // ToList runs the query inside the try block. Returning the bare query would defer
                // execution until after the connection is closed again.
                return AccessVectors.Where(p => p.ReferenceObjectId == entityObjectId).ToList();

            }
            finally
            {
                if (wasClosed)
                    Database.Connection.Close();
            }

        }


        /// <summary>
        /// Gets a collection of <see cref="IAccessVector"/>
        /// </summary>
        /// <param name="entityObjectId"><see cref="Guid"/> to the <see cref="DataEntity"/> to return the vectors of the parent for</param>
        /// <param name="trusteeObjectId"><see cref="Guid"/> to the trustee</param>
        /// <param name="recursive">A flag, that tells of the child parents should be returned recursively</param>
        /// <returns>A <see cref="System.Collections.Generic.IEnumerable{IAccessVector}"/></returns>
        public IEnumerable<IAccessVector> GetAccessVectors(Guid entityObjectId, Guid trusteeObjectId, bool recursive = true)
        {
            var connection = Database.Connection;
            var wasClosed = connection.State == System.Data.ConnectionState.Closed;
            try
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandType = System.Data.CommandType.StoredProcedure;
                    command.CommandText = "[org].[spGetAccessVectors]";
                    command.Transaction = Database.CurrentTransaction?.UnderlyingTransaction;
                    // SqlClient binds stored-procedure parameters by name, so the order of these
                    // three Add calls does not matter.
                    command.Parameters.Add(new System.Data.SqlClient.SqlParameter() { ParameterName = "@trusteeObjectId", Value = trusteeObjectId });
                    command.Parameters.Add(new System.Data.SqlClient.SqlParameter() { ParameterName = "@entityObjectId", Value = entityObjectId });
                    command.Parameters.Add(new System.Data.SqlClient.SqlParameter() { ParameterName = "@recursive", Value = recursive });

                    if (wasClosed)
                        connection.Open();
                    using (var reader = command.ExecuteReader())
                    {
                        // The reader is handed to DbSetExtensions.FromReader with null as its
                        // second argument, and its result is returned as the method's result.
                        return DbSetExtensions.FromReader<AccessVector>(reader, null);
                    }
                }
            }
            finally
            {
                if (wasClosed)
                    connection.Close();
            }
        }

        /// <summary>
        /// Returns all entities a permission has write access for
        /// </summary>
        /// <param name="permissionObjectId">The objectId of the permission which usually should be a subset of <see cref="ITenantPermission.ObjectId"/></param>
        /// <param name="recursive">A flag that tells if the rules for the usergroup (if any) should be respected</param>
        /// <returns>An <see cref="IEnumerable{AccessVector}"/></returns>
        public IEnumerable<AccessVector> GetAccessVectorsForPermission(Guid permissionObjectId, bool recursive = false)
        {
            var connection = Database.Connection;
            var wasClosed = connection.State == System.Data.ConnectionState.Closed;
            try
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandType = System.Data.CommandType.StoredProcedure;
                    command.CommandText = "[org].[spGetAccessVectorsForPermission]";
                    command.Transaction = Database.CurrentTransaction?.UnderlyingTransaction;
                    // The permission id is sent to the procedure through its @userObjectId
                    // parameter.
                    command.Parameters.Add(new System.Data.SqlClient.SqlParameter() { ParameterName = "@userObjectId", Value = permissionObjectId });
                    command.Parameters.Add(new System.Data.SqlClient.SqlParameter() { ParameterName = "@recursive", Value = recursive });

                    if (wasClosed)
                        connection.Open();
                    using (var reader = command.ExecuteReader())
                    {
                        var ctx = ((IObjectContextAdapter)this).ObjectContext;
                        return ctx.Translate<AccessVector>(reader).ToList();
                    }
                }
            }
            finally
            {
                if (wasClosed)
                    connection.Close();
            }
        }

        /// <summary>
        /// Gets all asscess vectors (alias entities) a user has write access for
        /// </summary>
        /// <param name="userObjectId"><see cref="Guid">Object Id</see> of an instance of <see cref="IOrgUser"/></param>
        /// <param name="includePermission">A flag that determines that also the usergroup permissions should be read</param>
        /// <param name="recursive">A flag that determions that recursive value of entities by table and field definitions should be returned</param>
        /// <returns></returns>
        public IEnumerable<AccessVector> GetAccessVectorsForUser(Guid userObjectId, bool includePermission = false, bool recursive = false)
        {
            var connection = Database.Connection;
            var wasClosed = connection.State == System.Data.ConnectionState.Closed;
            try
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandType = System.Data.CommandType.StoredProcedure;
                    command.CommandText = "[org].[spGetAccessVectorsForUser]";
                    command.Transaction = Database.CurrentTransaction?.UnderlyingTransaction;
                    // Three parameters go to the procedure: the user id and the two flags, passed
                    // as their bool values.
                    command.Parameters.Add(new System.Data.SqlClient.SqlParameter() { ParameterName = "@userObjectId", Value = userObjectId });
                    command.Parameters.Add(new System.Data.SqlClient.SqlParameter() { ParameterName = "@includePermissions", Value = includePermission });
                    command.Parameters.Add(new System.Data.SqlClient.SqlParameter() { ParameterName = "@recursive", Value = recursive });

                    if (wasClosed)
                        connection.Open();
                    using (var reader = command.ExecuteReader())
                    {
                        var ctx = ((IObjectContextAdapter)this).ObjectContext;
                        return ctx.Translate<AccessVector>(reader).ToList();
                    }
                }
            }
            finally
            {
                if (wasClosed)
                    connection.Close();
            }
        }

        /// <summary>
        /// Both filters are optional. With the defaults, Guid.Empty and null, no parameters are
        /// added at all and the procedure runs with only what it declares for itself.
        /// </summary>
        public async Task<IEnumerable<ICustomFunction>> GetCustomFunctionsAsync(Guid objectId = default, string name=null)
        {
            var closeOnExit = Database.Connection.State == System.Data.ConnectionState.Closed;
            using (var command = Database.Connection.CreateCommand())
            {
                command.CommandType = System.Data.CommandType.StoredProcedure;
                command.CommandText = "[org].[spGetCustomFunctions]";
                command.Transaction = Database.CurrentTransaction?.UnderlyingTransaction;
                // The parameter is omitted entirely rather than sent as a null or empty value. For
                // example, a call with only a name sends @name alone.
                if (objectId != Guid.Empty)
                    command.Parameters.Add(new System.Data.SqlClient.SqlParameter()
                    { ParameterName = "@objectId", Value = objectId });

                if (!string.IsNullOrEmpty(name))
                    command.Parameters.Add(new System.Data.SqlClient.SqlParameter()
                    { ParameterName = "@name", Value = name });

                try
                {
                    if (closeOnExit)
                        await Database.Connection.OpenAsync();

                    using (var reader = await command.ExecuteReaderAsync())
                    {
                        return ((IObjectContextAdapter)this).ObjectContext.Translate<CustomFunction>(reader).ToList();
                    }
                }
                finally
                {
                    if (closeOnExit) Database.Connection.Close();
                }
            }
        }

        /// <summary>
        /// Gets a collection of <see cref="FieldDescriptor"/> of a given <see cref="TableDescriptor"/>
        /// </summary>
        /// <param name="tableObjectId"><see cref="Guid"/> of a <see cref="TableDescriptor"/></param>
        /// <returns>A collection of field descriptors</returns>
        public IEnumerable<FieldDescriptor> GetFieldDescriptorsForTable(Guid tableObjectId)
        {
            var connection = Database.Connection;
            var wasClosed = connection.State == System.Data.ConnectionState.Closed;
            try
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandType = System.Data.CommandType.StoredProcedure;
                    command.CommandText = "[org].[spGetFieldDescriptorsForTable]";
                    command.Transaction = Database.CurrentTransaction?.UnderlyingTransaction;
                    command.Parameters.Add(new System.Data.SqlClient.SqlParameter() { ParameterName = "@tableObjectId", Value = tableObjectId });

                    if (wasClosed)
                        connection.Open();
                    using (var reader = command.ExecuteReader())
                    {
                        return ((IObjectContextAdapter)this).ObjectContext.Translate<FieldDescriptor>(reader).ToList();
                    }
                }
            }
            finally
            {
                if (wasClosed)
                    connection.Close();
            }
        }

        public async Task<IEnumerable<IFieldDescriptor>> GetFieldDescriptorsForTableAsync(Guid tableObjectId)
        {
            var closeOnExit = Database.Connection.State == System.Data.ConnectionState.Closed;
            using (var command = Database.Connection.CreateCommand())
            {
                command.CommandType = System.Data.CommandType.StoredProcedure;
                command.CommandText = "[org].[spGetFieldDescriptorsForTable]";
                command.Transaction = Database.CurrentTransaction?.UnderlyingTransaction;
                command.Parameters.Add(new System.Data.SqlClient.SqlParameter() { ParameterName = "@tableObjectId", Value = tableObjectId });
                // The current user's ObjectId is sent alongside the table id. If CurrentUser is
                // null this line throws before the connection is opened, so there is nothing to
                // close.
                command.Parameters.Add(new System.Data.SqlClient.SqlParameter() { ParameterName = "@userObjectId", Value = ((IDataEntityBase)CurrentUser).ObjectId });
                try
                {
                    if (closeOnExit)
                        await Database.Connection.OpenAsync();

                    using (var reader = await command.ExecuteReaderAsync())
                    {
                        // The awaited FromReaderAsync call runs inside the using block, so the
                        // reader stays open until it has finished.
                        return await DbSetExtensions.FromReaderAsync<FieldDescriptor>(reader, null);
                    }
                }
                finally
                {
                    if (closeOnExit) Database.Connection.Close();
                }
            }
        }


        public async Task<IEnumerable<IIndexDescriptor>> GetIndexDescriptorsForTableAsync(Guid tableObjectId, string name = null)
        {
            var closeOnExit = Database.Connection.State == System.Data.ConnectionState.Closed;
            using (var command = Database.Connection.CreateCommand())
            {
                command.CommandType = System.Data.CommandType.StoredProcedure;
                command.CommandText = "[org].[sp_getIndexDescriptorsForTable]";
                command.Transaction = Database.CurrentTransaction?.UnderlyingTransaction;
                command.Parameters.Add(new System.Data.SqlClient.SqlParameter() { ParameterName = "@tableObjectId", Value = tableObjectId });
                if (!string.IsNullOrEmpty(name))
                    command.Parameters.Add(new System.Data.SqlClient.SqlParameter() { ParameterName = "@indexName", Value = name });

                try
                {
                    if (closeOnExit)
                        await Database.Connection.OpenAsync();

                    using (var reader = await command.ExecuteReaderAsync())
                    {
                        return await DbSetExtensions.FromReaderAsync<IndexDescriptor>(reader, null);
                    }
                }
                finally
                {
                    if (closeOnExit) Database.Connection.Close();
                }
            }
        }

        #endregion


        /// <summary>
        /// Uses reflection to reach the ObjectContext of an entity that carries a public
        /// _entityWrapper field. It returns null when the entity has no such field, or when the
        /// wrapper has no Context property.
        /// </summary>
        public static System.Data.Entity.Core.Objects.ObjectContext GetObjectContextFromEntity(object entity)
        {
            // EntityObject is accessible through the _entityWrapper field.
            var fi = entity.GetType().GetField("_entityWrapper");
            if (fi == null)
            {
                return null;
            }
            var entityWrapper = fi.GetValue(entity);

            // EntityWrapper has a public Context property.
            var pi = entityWrapper.GetType().GetProperty("Context");
            return (System.Data.Entity.Core.Objects.ObjectContext)pi?.GetValue(entityWrapper, null);
        }


        /// <summary>
        /// Starts a transaction on this context's connection. The stored-procedure methods above
        /// pick it up through Database.CurrentTransaction until it is committed or disposed.
        /// </summary>
        public DbContextTransaction BeginTransaction()
        {
            return Database.BeginTransaction();
        }


        /// <summary>
        /// Builds the EF model for every mapped entity. Entities without ToTable keep their
        /// conventional table names, and all of them go to the org schema. The model is normally
        /// built once per context type and cached, so changes here take effect on the next
        /// application start.
        /// </summary>
        protected override void OnModelCreating(DbModelBuilder modelBuilder)
        {
            _logger.Debug("DataContext - OnModelCreating");

            base.OnModelCreating(modelBuilder);
            // Places mapped tables in the org schema, the same schema the stored procedures above
            // are called in.
            modelBuilder.HasDefaultSchema("org");
          
            modelBuilder.Conventions.Add(new NonPublicColumnAttributeConvention());

            // Fluent API
            modelBuilder.Entity<AccessVector>()
                .Property(p => p.UniqueId)
                .HasDatabaseGeneratedOption(DatabaseGeneratedOption.Identity);

           

            
            // DatabaseGeneratedOption.None means the application must assign ObjectId before
            // insert; EF sends that value as the key.
            modelBuilder.Entity<BinaryObject>()
                .Property(p => p.ObjectId)
                .HasDatabaseGeneratedOption(DatabaseGeneratedOption.None);

            // Ignored properties have no column: EF neither stores nor loads them.
            modelBuilder.Entity<BinaryObject>()
                .Ignore(i => i.Title);

            modelBuilder.Entity<BinaryObject>()
                .Ignore(i => i.TitleTranslations);


            modelBuilder.Entity<PersistedVariable>()
                .Property(p => p.ObjectId)
                .HasDatabaseGeneratedOption(DatabaseGeneratedOption.None);

            modelBuilder.Entity<OrgImage>()
                .Property(p => p.ObjectId)
                .HasDatabaseGeneratedOption(DatabaseGeneratedOption.None);


            #region DataProperty

            // Index annotations only take effect when a schema is generated from this model. Here
            // ObjectId gets a unique non-clustered index, and UniqueId below gets the unique
            // clustered one.
            modelBuilder.Entity<DataProperty>()
                .Property(p => p.ObjectId)
                .HasColumnAnnotation(IndexAnnotation.AnnotationName,
                    new IndexAnnotation(new IndexAttribute("PK_Properties_ObjectId") { IsClustered = false, IsUnique = true }));

            modelBuilder.Entity<DataProperty>()
                .Property(p => p.UniqueId)
                .HasColumnAnnotation(IndexAnnotation.AnnotationName,
                    new IndexAnnotation(new IndexAttribute("IX_Properties_UniqueIdClustered") { IsClustered = true, IsUnique = true }));


            #endregion



            #region OrgDataProperties

            // Property groups take their ObjectId from the application and get the same two-index
            // layout as DataProperty.
            modelBuilder.Entity<OrgDataProperties>()
                .Property(p => p.ObjectId)
                .HasDatabaseGeneratedOption(DatabaseGeneratedOption.None)
                .HasColumnAnnotation(IndexAnnotation.AnnotationName,
                    new IndexAnnotation(new IndexAttribute("PK_PropertyGroups")
                    {IsClustered = false, IsUnique = true}));

            modelBuilder.Entity<OrgDataProperties>()
                .Property(p => p.UniqueId)
                .HasColumnAnnotation(IndexAnnotation.AnnotationName,
                    new IndexAnnotation(new IndexAttribute("IX_PropertyGroups_UniqueIdClustered")
                        {IsClustered = true, IsUnique = true}));

            // Each DataProperty needs a group, found through ReferenceObjectId. Deleting a group
            // also deletes its properties.
            modelBuilder.Entity<OrgDataProperties>()
                .HasMany(m => m.InternalProperties )
                .WithRequired()
                .HasForeignKey(k => k.ReferenceObjectId)
                .WillCascadeOnDelete();

            #endregion

            #region CustomFunction

            modelBuilder.Entity<CustomFunction>()
                .Property(p => p.ObjectId)
                .HasDatabaseGeneratedOption(DatabaseGeneratedOption.None);
            #endregion

            #region PersistedVariable
            modelBuilder.Entity<PersistedVariable>()
                .Property(p => p.ObjectId)
                .HasDatabaseGeneratedOption(DatabaseGeneratedOption.None);

            // ObjectId is the application-assigned key, while UniqueId is an identity column that
            // the database numbers.
            modelBuilder.Entity<PersistedVariable>()
                .Property(p => p.UniqueId)
                .HasDatabaseGeneratedOption(DatabaseGeneratedOption.Identity);

            // Every value entry must have an owning variable; an entry without an Owner fails when
            // saved.
            modelBuilder.Entity<PersistedVariable>()
                .HasMany(m => m.ValueEntries)
                .WithRequired(o => o.Owner);

            #endregion

            #region PersistedVariableValue
            // Stored as decimal(38,4): four digits after the decimal point and at most 34 before
            // it.
            modelBuilder.Entity<PersistedVariableValue>()
                .Property(p => p.ValueAsDecimal)
                .HasPrecision(38,4);
            #endregion

            #region Tenants
            // Maps to org.Tenants.
            modelBuilder.Entity<Tenant>()
                .ToTable("Tenants");

            modelBuilder.Entity<Tenant>()
                .Property(p => p.ObjectId)
                .HasDatabaseGeneratedOption(DatabaseGeneratedOption.None);

            modelBuilder.Entity<Tenant>()
                .Ignore(i => i.Title);

            modelBuilder.Entity<Tenant>()
                .Ignore(i => i.TitleTranslations);
            #endregion



            #region TableDescriptor

            modelBuilder.Entity<TableDescriptor>()
                .ToTable("TableDescriptors");

            // The numeric ScopeOfVisibilityValue is stored in a column named ApplicationScope.
            // ScopeOfVisibility itself is ignored below, so only the value property reaches the
            // database.
            modelBuilder.Entity<TableDescriptor>()
                .Property(p => p.ScopeOfVisibilityValue)
                .HasColumnName(@"ApplicationScope");

            modelBuilder.Entity<TableDescriptor>()
                .Property(p => p.ObjectId)
                .HasDatabaseGeneratedOption(DatabaseGeneratedOption.None);

            // Fields and indexes each require a parent table. Deleting a TableDescriptor also
            // deletes its FieldDescriptors and IndexDescriptors.
            modelBuilder.Entity<TableDescriptor>()
                .HasMany(m => m.FieldsCollection)
                .WithRequired(r => r.TableEntity)
                .WillCascadeOnDelete();

            modelBuilder.Entity<TableDescriptor>()
                .HasMany(m => m.IndexCollection)
                .WithRequired(r => r.TableEntry)
                .WillCascadeOnDelete();
            
            // These properties have no columns on TableDescriptors.
            modelBuilder.Entity<TableDescriptor>()
                .Ignore(i => i.ScopeOfVisibility)
                .Ignore(i => i.Title)
                .Ignore(i => i.TitleTranslations);
            #endregion

            #region FieldDescriptor
            modelBuilder.Entity<FieldDescriptor>()
                .ToTable("FieldDescriptors");

            // Same column mapping as TableDescriptor: the value property goes to ApplicationScope
            // and ScopeOfVisibility is not mapped.
            modelBuilder.Entity<FieldDescriptor>()
                .Property(p => p.ScopeOfVisibilityValue)
                .HasColumnName(@"ApplicationScope");

            modelBuilder.Entity<FieldDescriptor>()
                .Property(p => p.ObjectId)
                .HasDatabaseGeneratedOption(DatabaseGeneratedOption.None);

            modelBuilder.Entity<FieldDescriptor>()
                .Ignore(i => i.ScopeOfVisibility);
            #endregion


            #region IndexDescriptor

            modelBuilder.Entity<IndexDescriptor>()
                .ToTable("IndexDescriptors");

            // These bare Property calls only select the properties; they add no column settings
            // beyond the conventions.
            modelBuilder.Entity<IndexDescriptor>()
                .Property(p => p.IsAutoCount);

            modelBuilder.Entity<IndexDescriptor>()
                .Property(p => p.IsUnique);

            modelBuilder.Entity<IndexDescriptor>()
                .Property(p => p.ParserExpression);

            modelBuilder.Entity<IndexDescriptor>()
                .Property(p => p.Position);

            modelBuilder.Entity<IndexDescriptor>()
                .Property(p => p.StringLength);

            modelBuilder.Entity<IndexDescriptor>()
                .Property(p => p.SqlExpression);

            modelBuilder.Entity<IndexDescriptor>()
                .Property(p => p.TableObjectId);


            modelBuilder.Entity<IndexDescriptor>()
                .Property(p => p.ObjectId)
                .HasDatabaseGeneratedOption(DatabaseGeneratedOption.None);

            // Configures, from the index side, the same relationship declared on
            // TableDescriptor.IndexCollection and names TableObjectId as its foreign key. The
            // settings on both sides must stay consistent.
            modelBuilder.Entity<IndexDescriptor>()
                .HasRequired(o => o.TableEntry)
                .WithMany(m => m.IndexCollection)
                .HasForeignKey(k => k.TableObjectId);
            

            modelBuilder.Entity<IndexDescriptor>()
                .Ignore(i => i.Table)
                .Ignore(i => i.TitleTranslations);

            modelBuilder.Entity<IndexDescriptor>()
                .Ignore(i => i.Table)
                .Ignore(i => i.Title);

            #endregion

            #region RelationDescriptor
            
            modelBuilder.Entity<RelationDescriptor>()
                .ToTable("RelationDescriptors");

            // RelationDescriptor keys are assigned by the application, and Name has no column.
            modelBuilder.Entity<RelationDescriptor>()
               .Property(p => p.ObjectId)
               .HasDatabaseGeneratedOption(DatabaseGeneratedOption.None);

            modelBuilder.Entity<RelationDescriptor>()
                .Ignore(i => i.Name);
            #endregion

            #region SumExpressions

            modelBuilder.Entity<SumExpression>()
                .ToTable("SumExpressions");

            modelBuilder.Entity<SumExpression>()
                .Property(p => p.ObjectId)
                .HasDatabaseGeneratedOption(DatabaseGeneratedOption.None);

            modelBuilder.Entity<SumExpression>()
                .Property(p => p.UniqueId)
                .HasDatabaseGeneratedOption(DatabaseGeneratedOption.Identity);

            // The ConditionExpression property maps to a column named Condition.
            modelBuilder.Entity<SumExpression>()
                .Property(p => p.ConditionExpression)
                .HasColumnName(@"Condition");

            modelBuilder.Entity<SumExpression>()
                .Property(p => p.GroupByExpression);

            // Only the raw OptionsValue is stored, in the Options column; the Options property is
            // ignored below.
            modelBuilder.Entity<SumExpression>()
                .Property(p => p.OptionsValue)
                .HasColumnName("Options");

            modelBuilder.Entity<SumExpression>()
                .Property(p => p.TableObjectId);

            // Each sum expression needs a table through TableObjectId. WithMany() without an
            // argument means TableDescriptor has no collection navigating back to its sum
            // expressions.
            modelBuilder.Entity<SumExpression>()
                .HasRequired(r => r.TableEntry)
                .WithMany()
                .HasForeignKey(k => k.TableObjectId);

            modelBuilder.Entity<SumExpression>()
                .Ignore(i => i.Options);
            modelBuilder.Entity<SumExpression>()
                .Ignore(i => i.Table);
            modelBuilder.Entity<SumExpression>()
                .Ignore(i => i.TitleTranslations);
            modelBuilder.Entity<SumExpression>()
                .Ignore(i => i.Title);


            #endregion

            #region UserMark

            modelBuilder.Entity<UserMark>()
                .Property(p => p.ObjectId)
                .HasDatabaseGeneratedOption(DatabaseGeneratedOption.None);

            // Entries may exist without a mark because the foreign key is optional. When a mark is
            // deleted, its entries are deleted with it.
            modelBuilder.Entity<UserMark>()
                .HasMany(m => m.Entries)
                .WithOptional()
                .HasForeignKey(k => k.UserMarkObjectId)
                .WillCascadeOnDelete(true);

            // A user mark must reference a table. Its foreign key comes from EF conventions, since
            // none is named here.
            modelBuilder.Entity<UserMark>()
                .HasRequired(r => r.TableEntry);
            
            modelBuilder.Entity<UserMark>()
                .Ignore(i => i.TitleTranslations)
                .Ignore(i => i.Title);

            #endregion

            #region UserMarkExpression

            modelBuilder.Entity<UserMarkExpression>()
                .Property(p => p.ObjectId)
                .HasDatabaseGeneratedOption(DatabaseGeneratedOption.None);

            // UserMarkExpression requires a table in the same way, with a conventional foreign
            // key.
            modelBuilder.Entity<UserMarkExpression>()
                .HasRequired(r => r.TableEntry);

            modelBuilder.Entity<UserMarkExpression>()
                .Ignore(i => i.TitleTranslations);
            
            modelBuilder.Entity<UserMarkExpression>()
                .Ignore(i => i.Title);

            #endregion



            // The base configuration runs a second time, after all entity mappings above.
            base.OnModelCreating(modelBuilder);
        }



        protected override void Dispose(bool disposing)
        {
            // Disposes the scope cached by the Scope property only during explicit disposal.
            // _scope stays null if Scope was never read, hence the null-conditional call.
            if (disposing)
            {
                _scope?.Dispose();
            }
            
            base.Dispose(disposing);
        }
    }
}
