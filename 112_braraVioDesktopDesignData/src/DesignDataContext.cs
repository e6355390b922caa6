/*
 * Maps the design-time layout model (workspaces, columns, frames, layout elements, symbols,
 * translations, table and field descriptors) onto the org schema with Entity Framework 6, and
 * loads a workspace tree for one user through a stored procedure. The string constructor turns off
 * database initialization, lazy loading and proxies, and clears an IsModified flag on every entity
 * Entity Framework materializes. GetWorkspaceForUser reads up to four result sets in a fixed order
 * (workspace, frames, column–frame rows, elements). It builds each entity through the Autofac
 * lifetime scope and then hangs elements under frames and tab containers by ParentObjectId. The
 * scope is created on first use and disposed with the context, and OnModelCreating supplies the
 * table, column and relationship mapping that the DbSets rely on.
 */
using Autofac;
using log4net;
using braraVio.Common.ComponentModel;
using braraVio.Common.Data.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Entity;
using braraVio.Data.Common.Extensions;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Extensions;
using braraVio.Data.Shared;
using braraVio.Design.Data.Model;
using braraVio.Desktop.Design.Contracts;
using braraVio.Desktop.Design.Contracts.ComponentModel;
using braraVio.Desktop.Design.Data.Model;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Entity;
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data;
using System.Data.Common;
using System.Data.Entity;
using System.Data.Entity.Core.Mapping;
using System.Data.Entity.Core.Metadata.Edm;
using System.Data.Entity.Core.Objects;
using System.Data.Entity.Infrastructure;
using System.Data.Entity.Infrastructure.Annotations;
using System.Data.Entity.ModelConfiguration.Conventions;
using System.Data.SqlClient;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;

namespace braraVio.Desktop.Design.Data
{
    /// <summary>
    /// Entity Framework context for the layout designer, exposed through IDesignDataContext.
    /// Entities that a load creates come from the Autofac scope rather than from new, so they get
    /// their registered dependencies.
    /// </summary>
    public class DesignDataContext : DataContextBase, IDesignDataContext
    {
        private static readonly ILog _logger = typeof(DesignDataContext).Logger();

        /// <summary>
        /// Uses the connection named DesignDataContext from configuration.
        /// </summary>
        public DesignDataContext() : this("DesignDataContext")
        {
        }

        /// <summary>
        /// Both the NullDatabaseInitializer and the disabled lazy loading and proxies mean related
        /// data is never fetched or created implicitly. Navigation properties stay empty unless a
        /// query includes them or GetWorkspaceForUser wires them by hand.
        /// </summary>
        public DesignDataContext(string connection) : base(connection)
        {
            Database.SetInitializer(new NullDatabaseInitializer<DesignDataContext>());
            Configuration.LazyLoadingEnabled = false;
            Configuration.ProxyCreationEnabled = false;
            ((IObjectContextAdapter)this).ObjectContext.ObjectMaterialized += (sender, args) =>
            {
                if (args.Entity == null)
                    return;
                // The property is looked up by name through reflection on each materialized
                // entity, so any entity class with a settable IsModified property starts out
                // unmodified after loading. Classes without one are skipped, and null entities
                // return early.
                PropertyInfo isModifiedProperty = args.Entity.GetType().GetProperty("IsModified");
                if (isModifiedProperty != null)
                    isModifiedProperty.SetValue(args.Entity, false);
            };
        }

        /// <summary>
        /// Wraps an existing ObjectContext. With ownsContext false, disposing this instance leaves
        /// the wrapped context open, which CreateSafeDataContext relies on. Unlike the string
        /// constructor, this one leaves lazy loading and proxy settings as they are and hooks no
        /// materialization handler.
        /// </summary>
        public DesignDataContext(ObjectContext context, bool ownsContext) : base(context, ownsContext)
        {
            // Setting the initializer again keeps a context built this way from creating or
            // migrating the database.
            Database.SetInitializer(new NullDatabaseInitializer<DesignDataContext>());
        }

        public DbSet<AccessVector> AccessVectors { get; set; }
        public DbSet<ActionButton> ActionButtons { get; set; }
        public DbSet<OrgImage> Images { get; set; }
        public DbSet<LayoutColumn> Columns { get; set; }
        public DbSet<LayoutContainer> Containers { get; set; }
        public DbSet<LayoutElement> Elements { get; set; }
        public DbSet<LayoutFont> Fonts { get; set; }
        public DbSet<LayoutFrame> Frames { get; set; }
        public DbSet<LayoutLabel> Labels { get; set; }
        public DbSet<Symbol> Symbols { get; set; }
        public DbSet<SymbolGroup> SymbolGroups { get; set; }
        public DbSet<SymbolGroupMap> SymbolGroupMaps { get; set; }
        public DbSet<Translation> Translations { get; set; }
        public DbSet<Workspace> Workspaces { get; set; }
        public DbSet<WorkspaceColumn> WorkspaceColumns { get; set; }
        public DbSet<WorkspaceColumnFrameMap> WorkspaceFrameMaps { get; set; }
        public DbSet<WorkspaceGroup> WorkspaceGroups { get; set; }
        public DbSet<WorkspaceGroupMap> WorkspaceGroupMaps { get; set; }
        public DbSet<FieldDescriptor> FieldDescriptors { get; set; }
        public DbSet<PersistedVariable> PersistedVariables { get; set; }
        public DbSet<OrgDataProperties> PropertyGroups { get; set; }
        public DbSet<TableDescriptor> TableDescriptors { get; set; }

        /// <summary>
        /// Begins a child lifetime scope of ComponentFactory.CurrentScope on first access and
        /// reuses it afterwards. Everything resolved through it lives until Dispose releases the
        /// scope.
        /// </summary>
        protected override ILifetimeScope Scope => _scope ?? (_scope = ComponentFactory.CurrentScope.BeginLifetimeScope());

        /// <summary>
        /// Explicit interface member that hands callers the base DbContext Database, giving them
        /// the raw connection and commands.
        /// </summary>
        Database IDesignDataContext.Database => base.Database;

        /// <summary>
        /// Runs the same stored procedure as the synchronous overload and lets the SetValuesOnAsync
        /// extension fill the workspace from the reader. Throws EntityNotFoundException carrying
        /// the workspace ObjectId when the procedure returns no rows.
        /// </summary>
        public async Task GetWorkspaceForUserAsync(Workspace workspace, Guid userObjectId)
        {
            // because Async will auto dispose already open connections we have to remember that
            bool closeOnExit = !(Database.Connection.State == ConnectionState.Open);
            // The command is created on the context's own connection, so it runs under whatever
            // state and transaction that connection has.
            using (DbCommand command = Database.Connection.CreateCommand())
            {
                command.CommandType = CommandType.StoredProcedure;
                command.CommandText = "[org].[spGetWorkspaceForUser]";
                command.Parameters.Add(new SqlParameter()
                {
                    ParameterName = "@workspaceObjectId",
                    SqlDbType = SqlDbType.UniqueIdentifier,
                    Value = workspace.ObjectId
                });
                command.Parameters.Add(new SqlParameter()
                {
                    ParameterName = "@userObjectId",
                    SqlDbType = SqlDbType.UniqueIdentifier,
                    Value = userObjectId
                });

                try
                {
                    // Opens the connection only when it was closed on entry. This pairs with the
                    // finally block, so a connection the caller had opened stays open afterwards.
                    if (closeOnExit) await Database.Connection.OpenAsync();
                    using (var reader = await command.ExecuteReaderAsync())
                    {
                        if (!reader.HasRows)
                            throw new EntityNotFoundException(workspace.ObjectId);
                        await reader.SetValuesOnAsync(workspace);
                    }
                }
                finally
                {
                    // Closes only a connection this method opened. It runs whether the read
                    // succeeded or threw.
                    if (closeOnExit) Database.Connection.Close();
                }
            }
        }

        /// <summary>
        /// Creates the workspace through the scope, passing the Guid as a typed constructor
        /// parameter, then loads it through the overload that takes an instance. The workspace
        /// type's registration must accept a Guid argument.
        /// </summary>
        public Workspace GetWorkspaceForUser(Guid workspaceObjectId, Guid userObjectId)
        {
            // TypedParameter matches by type, so the workspaceObjectId goes to whichever
            // constructor parameter is of type Guid.
            Workspace result = Scope.Resolve<Workspace>(new TypedParameter(typeof(Guid), workspaceObjectId));
            return GetWorkspaceForUser(result, userObjectId);
        }

        /// <summary>
        /// Fills the passed workspace in place and returns that same instance. Result set 1 is the
        /// workspace row, set 2 its frames, set 3 one row per column–frame pair, and set 4 the
        /// layout elements. A later set that is missing or empty is skipped, and frames and
        /// elements are linked only after the reader is done.
        /// </summary>
        public Workspace GetWorkspaceForUser(Workspace workspace, Guid userObjectId)
        {
            // Same rule as the async overload: only a connection closed on entry is opened and
            // later closed here.
            bool closeOnExit = Database.Connection.State != ConnectionState.Open;
            using (DbCommand command = Database.Connection.CreateCommand())
            {
                command.CommandType = CommandType.StoredProcedure;
                command.CommandText = "[org].[spGetWorkspaceForUser]";
                command.Parameters.Add(new SqlParameter()
                {
                    ParameterName = "@workspaceObjectId",
                    SqlDbType = SqlDbType.UniqueIdentifier,
                    Value = workspace.ObjectId
                });
                command.Parameters.Add(new SqlParameter()
                {
                    ParameterName = "@userObjectId",
                    SqlDbType = SqlDbType.UniqueIdentifier,
                    Value = userObjectId
                });

                try
                {
                    // The connection is opened only when it was closed on entry, so the finally
                    // block closes only what this method opened.
                    if (closeOnExit) Database.Connection.Open();
                    // Frames and elements are kept here until all result sets have been read,
                    // because element parents can only be resolved once both collections are
                    // complete.
                    HashSet<LayoutFrame> frames = new HashSet<LayoutFrame>();
                    HashSet<LayoutElement> elements = new HashSet<LayoutElement>();
                    using (var reader = command.ExecuteReader())
                    {
                        // No rows in the first result set means the workspace is unknown or not
                        // visible to this user, and the call throws with the workspace ObjectId.
                        if (!reader.HasRows)
                            throw new EntityNotFoundException(workspace.ObjectId);
                        // SetValuesOn reads the current row, so the reader must first be moved
                        // onto the workspace row.
                        if (!reader.Read())
                            throw new InvalidOperationException("Reader has no data");
                        reader.SetValuesOn(workspace);
                        // NextResult moves to the frame rows. Frames are built before the columns
                        // because set 3 attaches existing frames to columns by ObjectId.
                        if (reader.NextResult() && reader.HasRows)
                        {
                            // Maps column names to properties, including non-public ones that
                            // carry a ColumnAttribute. ToDictionary throws if two properties share
                            // a column name or one has a null name, so each ColumnAttribute on
                            // LayoutFrame needs a distinct explicit name.
                            var properties = typeof(LayoutFrame).GetProperties(System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                                .Where(p => p.GetCustomAttribute<ColumnAttribute>() != null).ToDictionary(k => k.GetCustomAttribute<ColumnAttribute>().Name);
                            while (reader.Read())
                            {
                                // A new frame is resolved for every row. Duplicates in the set are
                                // filtered only by the HashSet's equality for LayoutFrame.
                                LayoutFrame frame = Scope.Resolve<LayoutFrame>();
                                reader.SetValuesOn(frame, properties);
                                frames.Add(frame);
                            }
                        }
                        // Column rows repeat once per frame in a column. For example, column C
                        // with frames F1 and F2 gives two rows with the same ObjectId and
                        // FrameObjectId F1, then F2.
                        if (reader.NextResult() && reader.HasRows)
                        {
                            var properties = typeof(WorkspaceColumn).GetProperties(System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                                .Where(p => p.GetCustomAttribute<ColumnAttribute>() != null).ToDictionary(k => k.GetCustomAttribute<ColumnAttribute>().Name);
                            while (reader.Read())
                            {
                                // The ObjectId column must be non-null, because GetGuid throws on
                                // DBNull.
                                Guid columnObjectId = reader.GetGuid(reader.GetOrdinal("ObjectId"));
                                // Looks for a column already on the workspace, so repeated rows
                                // for column C reuse the first instance instead of building a
                                // second one. The search is linear, once per row.
                                WorkspaceColumn column = workspace.ColumnElements.FirstOrDefault(p => p.ObjectId == columnObjectId);
                                // Column fields are set only on the first row for that column.
                                // Values in later rows, apart from FrameObjectId, are not read.
                                if (column is null)
                                {
                                    column = Scope.Resolve<WorkspaceColumn>();
                                    reader.SetValuesOn(column, properties);
                                    workspace.AddFromDatastore(column);
                                }
                                // FrameObjectId may be NULL for a column without frames. That row
                                // then only makes sure the column exists.
                                var v = reader.GetValue(reader.GetOrdinal("FrameObjectId"));
                                if (v != DBNull.Value && v is Guid frameObjectId)
                                {
                                    // A frame id that is absent from result set 2 is ignored, so
                                    // the column simply lacks that frame.
                                    var frame = frames.FirstOrDefault(p => p.ObjectId == frameObjectId);
                                    if (frame != null)
                                        column.Add(frame);
                                }
                            }
                        }
                        // Elements arrive with a Discriminator column, and each row can therefore
                        // become a different LayoutElement subclass.
                        if (reader.NextResult() && reader.HasRows)
                        {
                            var properties = typeof(LayoutElement).GetProperties(System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                                .Where(p => p.GetCustomAttribute<ColumnAttribute>() != null).ToDictionary(k => k.GetCustomAttribute<ColumnAttribute>().Name);
                            while (reader.Read())
                            {
                                // The Discriminator holds the concrete element class name. The
                                // type is looked up in the braraVio.Desktop.Design.Data.Model namespace,
                                // so each discriminator value must match a class name there that
                                // the scope can resolve.
                                string discriminator = reader.GetString(reader.GetOrdinal("Discriminator"));
                                // Type.GetType with a name that is not assembly-qualified searches
                                // only the calling assembly and the core library. The concrete
                                // element classes must therefore live in this assembly.
                                Type elementType = Type.GetType($"braraVio.Desktop.Design.Data.Model.{discriminator}");
                                // The as cast yields null if the resolved type does not derive
                                // from LayoutElement. The discriminator must name a LayoutElement
                                // subclass.
                                LayoutElement element = Scope.Resolve(elementType) as LayoutElement;
                                reader.SetValuesOn(element, properties);
                                elements.Add(element);
                            }
                        }
                    }
                    // Links each element to its parent by ParentObjectId. A frame parent is
                    // checked first, then another element that is a tab item or tab control.
                    // Elements whose parent matches neither, or is another kind of element, stay
                    // unattached and do not appear in the returned tree.
                    foreach (var layoutElement in elements)
                    {
                        // A frame match puts the element in DialogElements, and continue skips the
                        // element search, so an id shared by a frame and an element always
                        // resolves to the frame.
                        var frame = frames.FirstOrDefault(p => p.ObjectId == layoutElement.ParentObjectId);
                        if (frame is not null)
                        {
                            frame.DialogElements.Add(layoutElement);
                            continue;
                        }
                        // Parents are searched among all loaded elements, so a child may appear
                        // before its parent in result set 4. Each lookup is linear, which makes
                        // the loop quadratic in the element count.
                        var parent = elements.FirstOrDefault(p => p.ObjectId == layoutElement.ParentObjectId);
                        if (parent is not null)
                        {
                            // LayoutTabItem is tested before LayoutTabControl, so a parent
                            // matching both takes the tab item path.
                            if (parent is LayoutTabItem tabItem)
                            {
                                tabItem.AddFromDatastore(layoutElement);
                                continue;
                            }

                            if (parent is LayoutTabControl tabControl)
                            {
                                tabControl.AddFromDatastore(layoutElement);
                                continue;
                            }
                        }
                    }
                    return workspace;
                }
                catch (Exception exception)
                {
                    // Logs with the exception attached and rethrows with throw;, which keeps the
                    // original stack trace for the caller.
                    _logger.Error(exception, "GetWorkspaceForUser FAILED");
                    throw;
                }
                finally
                {
                    // The state check avoids closing a connection that failed to open or was
                    // already closed while reading.
                    if (closeOnExit && Database.Connection.State == ConnectionState.Open) Database.Connection.Close();
                }
            }
        }

        /// <summary>
        /// Exposes the base CurrentUser through the interface.
        /// </summary>
        IUser IDesignDataContext.CurrentUser => CurrentUser;

        /// <summary>
        /// Walks the EF metadata from CLR type to object-space entity type, then to the conceptual
        /// entity set, then to its storage mapping. Each step uses Single, so a type that is not
        /// mapped, or a name with several matches, throws InvalidOperationException.
        /// </summary>
        public EntitySetMapping GetMapping(Type type)
        {
            var metadata = ((IObjectContextAdapter)this).ObjectContext.MetadataWorkspace;
            // The OSpace item collection is needed to translate an EDM entity type back to its CLR
            // type.
            var objectItemCollection = (ObjectItemCollection)metadata.GetItemCollection(DataSpace.OSpace);
            // The match is by exact CLR type, so passing a base or derived type returns a
            // different entity type or none at all.
            var entityType = metadata
                .GetItems<EntityType>(DataSpace.OSpace)
                .Single(t => objectItemCollection.GetClrType(t) == type);

            // Entity sets are matched by element type name. A set's element type is the root of
            // its hierarchy, so a derived type such as LookupList finds no set here.
            var entitySet = metadata
                .GetItems<EntityContainer>(DataSpace.CSpace).Single()
                .EntitySets.Single(s => s.ElementType.Name == entityType.Name);

            // Returns the CSSpace mapping that holds the table and column mapping fragments for
            // that entity set.
            var mapping = metadata.GetItems<EntityContainerMapping>(DataSpace.CSSpace).Single()
                .EntitySetMappings
                .Single(s => s.EntitySet == entitySet);
            return mapping;
        }

        /// <summary>
        /// Returns a context bound to the ObjectContext that already tracks the entity, so work on
        /// it stays in that context. When the entity has no such context, or that context is
        /// disposed, this instance is returned instead. Callers must not dispose the result without
        /// checking, because it may be this context.
        /// </summary>
        public DesignDataContext CreateSafeDataContext(object entity)
        {
            var ctx = entity.GetObjectContextFromEntity();
            try
            {
                // ownsContext false means disposing the new wrapper leaves the entity's
                // ObjectContext alive. The new wrapper is resolved from this context's scope, so
                // it is released when that scope is disposed.
                return ctx == null ? this : Scope.Resolve<DesignDataContext>(new TypedParameter(typeof(ObjectContext), ctx), new TypedParameter(typeof(bool), false));
            }
            catch (ObjectDisposedException)
            {
                // A disposed source context can't be wrapped, so the call falls back to this
                // context instead of failing.
                return this;
            }
        }

        /// <summary>
        /// Releases the lifetime scope, and with it everything resolved through it (workspaces,
        /// frames, elements, nested contexts), before the base context is disposed.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                _scope?.Dispose();
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// Builds the model once per context type. Any property that exists on an entity but has no
        /// column must be listed in an Ignore call here, or EF will expect a matching column.
        /// </summary>
        protected override void OnModelCreating(DbModelBuilder modelBuilder)
        {
            _logger.Debug("DesignDataContext - OnModelCreating");
            base.OnModelCreating(modelBuilder);

            // Tables without an explicit schema map into org, the schema that the stored
            // procedures also use.
            modelBuilder.HasDefaultSchema("org");

            // This convention is added before the entity calls below, so explicit configuration
            // below takes precedence for the properties it touches.
            modelBuilder.Conventions.Add(new NonPublicColumnAttributeConvention());

            // Frames use ObjectId as the key, so every frame reference elsewhere is a Guid.
            modelBuilder.Entity<LayoutFrame>().ToTable("LayoutFrames");
            modelBuilder.Entity<LayoutFrame>().HasKey(k => k.ObjectId);
            modelBuilder.Entity<LayoutFrame>().HasOptional(o => o.TableDescriptorElement);
            // DialogElements shares ParentObjectId with the LayoutElement.FrameElement and
            // LayoutContainer.ChildElements relationships below. One column points either at a
            // frame or at a container element.
            modelBuilder.Entity<LayoutFrame>()
              .HasMany(m => m.DialogElements)
              .WithOptional(r => r.FrameElement)
              .HasForeignKey(k => k.ParentObjectId);
            modelBuilder.Entity<LayoutFrame>()
              .HasMany(m => m.ListColumnElements)
              .WithRequired(r => r.ContainerElement)
              .HasForeignKey(k => k.FrameObjectId);
            // Property rows point at their owner through ReferenceObjectId. The cast in
            // WithRequired maps the generic ReferencingEntity navigation to this owner type, and
            // Workspace and WorkspaceGroup reuse the same pattern.
            modelBuilder.Entity<LayoutFrame>()
              .HasMany(m => m.PropertyElements)
              .WithRequired(r => (LayoutFrame)r.ReferencingEntity)
              .HasForeignKey(k => k.ReferenceObjectId);
            // These are presentation values not stored in LayoutFrames.
            modelBuilder.Entity<LayoutFrame>().Ignore(i => i.BackgroundImage);
            modelBuilder.Entity<LayoutFrame>().Ignore(i => i.Title);
            modelBuilder.Entity<LayoutFrame>().Ignore(i => i.TitleTranslations);

            // Subtypes mapped to the same table without an explicit Map form one
            // table-per-hierarchy set. EF's default Discriminator column holds the type name, the
            // same column GetWorkspaceForUser uses to pick a class.
            modelBuilder.Entity<LayoutElement>().ToTable("LayoutElements");
            modelBuilder.Entity<LayoutElement>().Property(p => p.DecimalDigits);
            modelBuilder.Entity<LayoutElement>().Property(p => p.ElementTypeValue).HasColumnName("ElementType");
            modelBuilder.Entity<LayoutElement>().Property(p => p.Expression);
            modelBuilder.Entity<LayoutElement>().Property(p => p.FontObjectId);
            modelBuilder.Entity<LayoutElement>().Property(p => p.FontParserExpression);
            modelBuilder.Entity<LayoutElement>().Property(p => p.Height);
            modelBuilder.Entity<LayoutElement>().Property(p => p.HorizontalAlignmentValue).HasColumnName("HorizontalAlignment");
            modelBuilder.Entity<LayoutElement>().Property(p => p.Is3D);
            // Left and Top are stored as XPos and YPos. The *Value properties above and below
            // carry stored enum values under the plain column names, while their typed
            // counterparts are ignored further down.
            modelBuilder.Entity<LayoutElement>().Property(p => p.Left).HasColumnName("XPos");
            modelBuilder.Entity<LayoutElement>().Property(p => p.ParentObjectId);
            modelBuilder.Entity<LayoutElement>().Property(p => p.Position);
            modelBuilder.Entity<LayoutElement>().Property(p => p.StaticText);
            modelBuilder.Entity<LayoutElement>().Property(p => p.SymbolGroupObjectId);
            modelBuilder.Entity<LayoutElement>().Property(p => p.SymbolObjectId);
            modelBuilder.Entity<LayoutElement>().Property(p => p.SymbolStretchModeValue).HasColumnName("SymbolStretchMode");
            modelBuilder.Entity<LayoutElement>().Property(p => p.TooltipExpression);
            modelBuilder.Entity<LayoutElement>().Property(p => p.TooltipTranslationsObjectId);
            modelBuilder.Entity<LayoutElement>().Property(p => p.Top).HasColumnName("YPos");
            modelBuilder.Entity<LayoutElement>().Property(p => p.TranslationsObjectId);
            modelBuilder.Entity<LayoutElement>().Property(p => p.UseStandardFont);
            modelBuilder.Entity<LayoutElement>().Property(p => p.VerticalAlignmentValue).HasColumnName("VerticalAlignment");
            modelBuilder.Entity<LayoutElement>().Property(p => p.ViewStateExpression);
            modelBuilder.Entity<LayoutElement>().Property(p => p.Width);
            // Font, frame and symbol are optional lookups with no inverse collection, so a null
            // foreign key just means none is set.
            modelBuilder.Entity<LayoutElement>()
              .HasOptional(o => o.FontElement)
              .WithMany()
              .HasForeignKey(fk => fk.FontObjectId);
            modelBuilder.Entity<LayoutElement>()
              .HasOptional(o => o.FrameElement)
              .WithMany()
              .HasForeignKey(fk => fk.ParentObjectId);
            modelBuilder.Entity<LayoutElement>()
              .HasOptional(o => o.SymbolElement)
              .WithMany()
              .HasForeignKey(fk => fk.SymbolObjectId);
            // Each ignored property has a stored counterpart (an *ObjectId or *Value property)
            // that EF maps instead.
            modelBuilder.Entity<LayoutElement>().Ignore(i => i.ElementType);
            modelBuilder.Entity<LayoutElement>().Ignore(i => i.Font);
            modelBuilder.Entity<LayoutElement>().Ignore(i => i.HorizontalAlignment);
            modelBuilder.Entity<LayoutElement>().Ignore(i => i.Parent);
            modelBuilder.Entity<LayoutElement>().Ignore(i => i.Symbol);
            modelBuilder.Entity<LayoutElement>().Ignore(i => i.SymbolGroup);
            modelBuilder.Entity<LayoutElement>().Ignore(i => i.SymbolStretchMode);
            modelBuilder.Entity<LayoutElement>().Ignore(i => i.Translations);
            modelBuilder.Entity<LayoutElement>().Ignore(i => i.Tooltip);
            modelBuilder.Entity<LayoutElement>().Ignore(i => i.TooltipTranslations);
            modelBuilder.Entity<LayoutElement>().Ignore(i => i.VerticalAlignment);
            // Data-bound elements may reference a field descriptor, and without a value no field
            // is attached.
            modelBuilder.Entity<DataboundElement>().HasOptional(o => o.FieldElement);

            modelBuilder.Entity<LayoutLabel>().Property(p => p.UseShortcutKey).HasColumnName("UseShortcutKey");
            modelBuilder.Entity<LayoutLabel>().Ignore(i => i.Text);

            // Both subtypes share the LookupValuesObjectId column in LayoutElements. StringLength
            // is stored through StringLengthValue, while the typed StringLength is ignored.
            modelBuilder.Entity<LookupList>().ToTable("LayoutElements");
            modelBuilder.Entity<LookupList>().Property(p => p.LookupValuesObjectId).HasColumnName("LookupValuesObjectId");
            modelBuilder.Entity<LookupList>().Property(p => p.StringLengthValue).HasColumnName("StringLength");
            modelBuilder.Entity<LookupList>()
              .HasOptional(o => o.LookupValuesElement)
              .WithMany()
              .HasForeignKey(fk => fk.LookupValuesObjectId);
            modelBuilder.Entity<LookupList>().Ignore(i => i.LookupValues);
            modelBuilder.Entity<LookupList>().Ignore(i => i.StringLength);

            modelBuilder.Entity<OptionsSelector>().ToTable("LayoutElements");
            modelBuilder.Entity<OptionsSelector>().Property(p => p.LookupValuesObjectId).HasColumnName("LookupValuesObjectId");

            // Container children use the same ParentObjectId column as frame dialog elements,
            // which is what allows nested tab containers.
            modelBuilder.Entity<LayoutContainer>()
              .HasMany(m => m.ChildElements)
              .WithOptional(r => r.ContainerElement)
              .HasForeignKey(f => f.ParentObjectId);

            // Each list column must belong to a frame (required FrameObjectId). Field and font are
            // optional.
            modelBuilder.Entity<LayoutColumn>().ToTable("LayoutColumns");
            modelBuilder.Entity<LayoutColumn>().Property(p => p.HeaderTranslationsObjectId);
            modelBuilder.Entity<LayoutColumn>().Property(p => p.HorizontalAlignmentValue).HasColumnName("HorizontalAlignment");
            modelBuilder.Entity<LayoutColumn>().Ignore(i => i.Field);
            modelBuilder.Entity<LayoutColumn>().Ignore(i => i.FieldLength);
            modelBuilder.Entity<LayoutColumn>().Ignore(i => i.Font);
            modelBuilder.Entity<LayoutColumn>().Ignore(i => i.Frame);
            modelBuilder.Entity<LayoutColumn>().Ignore(i => i.HeaderTranslations);
            modelBuilder.Entity<LayoutColumn>().Ignore(i => i.HorizontalAlignment);
            modelBuilder.Entity<LayoutColumn>()
              .HasOptional(o => o.FieldElement)
              .WithMany()
              .HasForeignKey(k => k.FieldObjectId);
            modelBuilder.Entity<LayoutColumn>()
              .HasOptional(o => o.FontElement)
              .WithMany()
              .HasForeignKey(k => k.FontObjectId);
            // Mirrors LayoutFrame.ListColumnElements from the container side without an inverse
            // collection.
            modelBuilder.Entity<LayoutColumn>()
                .HasRequired(r => r.ContainerElement)
                .WithMany()
                .HasForeignKey(k => k.FrameObjectId);

            // Every symbol requires an image. Groups is ignored, so symbol–group membership is
            // reached only through SymbolGroupMap rows.
            modelBuilder.Entity<Symbol>().HasRequired<OrgImage>(r => r.ImageElement);
            modelBuilder.Entity<Symbol>().Ignore(i => i.Groups);

            modelBuilder.Entity<SymbolGroup>().Ignore(i => i.PropertyElements);
            modelBuilder.Entity<SymbolGroup>().Property(p => p.ObjectId).HasColumnName("ObjectId").IsRequired();
            // Group membership is a many-to-many stored as SymbolGroupMap rows, and both keys on a
            // map row are required.
            modelBuilder.Entity<SymbolGroup>()
              .HasMany(p => p.GroupMap)
              .WithRequired(p => p.GroupElement)
              .HasForeignKey(k => k.GroupObjectId);
            modelBuilder.Entity<SymbolGroupMap>().Property(p => p.GroupObjectId).IsRequired();
            modelBuilder.Entity<SymbolGroupMap>().Property(p => p.SymbolObjectId).IsRequired();
            modelBuilder.Entity<SymbolGroupMap>().HasRequired<Symbol>(r => r.SymbolElement);

            // Workspaces are keyed by ObjectId, while UniqueId is mapped as an ordinary column.
            modelBuilder.Entity<Workspace>().ToTable("Workspaces");
            modelBuilder.Entity<Workspace>().Property(p => p.ObjectId);
            modelBuilder.Entity<Workspace>().Property(p => p.UniqueId);
            modelBuilder.Entity<Workspace>().HasKey(k => k.ObjectId);
            // Workspace columns reference their workspace through ParentObjectId, which is
            // required, so a column can't exist without a workspace.
            modelBuilder.Entity<Workspace>()
              .HasMany(m => m.ColumnElements)
              .WithRequired(r => r.WorkspaceElement)
              .HasForeignKey(k => k.ParentObjectId);
            modelBuilder.Entity<Workspace>()
              .HasMany(m => m.PropertyElements)
              .WithRequired(r => (Workspace)r.ReferencingEntity)
              .HasForeignKey(k => k.ReferenceObjectId);
            modelBuilder.Entity<Workspace>()
              .HasOptional(o => o.SymbolElement)
              .WithMany()
              .HasForeignKey(k => k.SymbolObjectId);
            modelBuilder.Entity<Workspace>().Ignore(i => i.Columns);
            modelBuilder.Entity<Workspace>().Ignore(i => i.Name);
            modelBuilder.Entity<Workspace>().Ignore(i => i.Symbol);
            modelBuilder.Entity<Workspace>().Ignore(i => i.Title);
            modelBuilder.Entity<Workspace>().Ignore(i => i.TitleTranslations);

            // Column-to-frame assignments live in a separate map table keyed by ColumnObjectId.
            // That is why the stored procedure returns one row per column–frame pair.
            modelBuilder.Entity<WorkspaceColumn>().ToTable("WorkspaceColumns");
            modelBuilder.Entity<WorkspaceColumn>().Property(p => p.ParentObjectId).HasColumnName("ParentObjectId");
            modelBuilder.Entity<WorkspaceColumn>().Property(p => p.Position).HasColumnName("Position");
            modelBuilder.Entity<WorkspaceColumn>().Property(p => p.Width).HasColumnName("Width");
            modelBuilder.Entity<WorkspaceColumn>()
              .HasMany(m => m.FrameElements)
              .WithRequired(r => r.ColumnElement)
              .HasForeignKey(k => k.ColumnObjectId);
            // A map row may have no frame attached, which matches the NULL FrameObjectId handled
            // during loading.
            modelBuilder.Entity<WorkspaceColumnFrameMap>()
              .HasOptional(r => r.FrameElement);
            modelBuilder.Entity<WorkspaceColumn>().Ignore(i => i.Frames);
            modelBuilder.Entity<WorkspaceColumn>().Ignore(i => i.Name);
            modelBuilder.Entity<WorkspaceColumn>().Ignore(i => i.Workspace);
            modelBuilder.Entity<WorkspaceColumn>().Ignore(i => i.WorkspaceElement);

            // Workspace groups own property rows and Mappers rows, and both are required on the
            // child side.
            modelBuilder.Entity<WorkspaceGroup>()
              .HasMany(m => m.PropertyElements)
              .WithRequired(r => (WorkspaceGroup)r.ReferencingEntity)
              .HasForeignKey(k => k.ReferenceObjectId);
            modelBuilder.Entity<WorkspaceGroup>()
              .HasMany(m => m.Mappers)
              .WithRequired(r => r.GroupElement)
              .HasForeignKey(k => k.GroupObjectId);

            // Descriptor ObjectIds are not generated by the database, so callers must assign the
            // Guid before insert.
            modelBuilder.Entity<TableDescriptor>().ToTable("TableDescriptors");
            modelBuilder.Entity<TableDescriptor>().Property(p => p.ScopeOfVisibilityValue).HasColumnName("ApplicationScope");
            modelBuilder.Entity<TableDescriptor>().Property(p => p.ObjectId).HasDatabaseGeneratedOption(DatabaseGeneratedOption.None);
            // Deleting a table descriptor deletes its fields and indexes at the database level.
            modelBuilder.Entity<TableDescriptor>().HasMany(m => m.FieldsCollection).WithRequired(r => r.TableEntity).WillCascadeOnDelete(true);
            modelBuilder.Entity<TableDescriptor>().HasMany(m => m.IndexCollection).WithRequired(r => r.TableEntry).WillCascadeOnDelete(true);
            modelBuilder.Entity<TableDescriptor>().Ignore(i => i.ScopeOfVisibility);
            modelBuilder.Entity<TableDescriptor>().Ignore(i => i.TitleTranslations);

            modelBuilder.Entity<FieldDescriptor>().ToTable("FieldDescriptors");
            modelBuilder.Entity<FieldDescriptor>().Property(p => p.ScopeOfVisibilityValue).HasColumnName("ApplicationScope");
            modelBuilder.Entity<FieldDescriptor>().Property(p => p.ObjectId).HasDatabaseGeneratedOption(DatabaseGeneratedOption.None);
            modelBuilder.Entity<FieldDescriptor>().Ignore(i => i.ScopeOfVisibility);

            // A translation is identified by the owning object's id plus its culture, so each
            // object has at most one text per culture.
            modelBuilder.Entity<Translation>().ToTable("Translations");
            modelBuilder.Entity<Translation>().HasKey(k => new { k.ReferenceObjectId, k.Culture });
            // UniqueId and CreatedOn are filled by the database. EF leaves them out of inserts and
            // reads them back afterwards.
            modelBuilder.Entity<Translation>().Property(p => p.UniqueId).HasDatabaseGeneratedOption(DatabaseGeneratedOption.Identity);
            modelBuilder.Entity<Translation>().Property(p => p.CreatedOn).HasDatabaseGeneratedOption(DatabaseGeneratedOption.Computed);
            modelBuilder.Entity<Translation>().Property(p => p.CreatedBy);
            modelBuilder.Entity<Translation>().Property(p => p.Culture);
            modelBuilder.Entity<Translation>().Property(p => p.IsoLanguage);
            modelBuilder.Entity<Translation>().Property(p => p.ModifiedBy);
            modelBuilder.Entity<Translation>().Property(p => p.ModifiedOn);
            modelBuilder.Entity<Translation>().Property(p => p.ReferenceObjectId);
            modelBuilder.Entity<Translation>().Property(p => p.Value);
            // IsModified is change-tracking state on the object and has no column. The
            // materialization handler resets it after each load.
            modelBuilder.Entity<Translation>().Ignore(i => i.IsModified);

            // The index annotations describe the model for schema generation. This context's own
            // initialization will not apply them, because it uses NullDatabaseInitializer.
            modelBuilder.Entity<OrgDataProperties>()
              .Property(p => p.ObjectId)
              .HasDatabaseGeneratedOption(DatabaseGeneratedOption.None)
              .HasColumnAnnotation(IndexAnnotation.AnnotationName,
                new IndexAnnotation(new IndexAttribute("PK_PropertyGroups")
                {
                    IsClustered = false,
                    IsUnique = true
                }));
            // UniqueId carries the clustered unique index, so rows are physically ordered by
            // UniqueId rather than by the Guid ObjectId.
            modelBuilder.Entity<OrgDataProperties>()
              .Property(p => p.UniqueId)
              .HasColumnAnnotation(IndexAnnotation.AnnotationName,
                new IndexAnnotation(new IndexAttribute("IX_PropertyGroups_UniqueIdClustered")
                {
                    IsClustered = true,
                    IsUnique = true
                }));
            // Deleting a property group also deletes its InternalProperties rows, which point back
            // at it through ReferenceObjectId.
            modelBuilder.Entity<OrgDataProperties>()
              .HasMany(p => p.InternalProperties)
              .WithRequired()
              .HasForeignKey(k => k.ReferenceObjectId)
              .WillCascadeOnDelete();
        }
    }
}
