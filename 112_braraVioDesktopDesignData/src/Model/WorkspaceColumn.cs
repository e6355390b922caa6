using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Runtime.Serialization;
using System.Threading.Tasks;
using braraVio.Common.ComponentModel;
using braraVio.Common.Data;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Desktop.Design.Contracts;
using braraVio.Desktop.Design.Contracts.ComponentModel;
using braraVio.Desktop.Design.Data.Collections;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Entity;
using Autofac;
using log4net;

namespace braraVio.Desktop.Design.Data.Model
{
    /// <summary>
    /// Works as a column of a designer workspace. This finally enables the multi column workspace feature.
    /// </summary>
    [Entity(SchemaName = "Layout", NativeTypeName = "DesignWorkspaceColumn")]
    public class WorkspaceColumn : EntityWithProperties, IWorkspaceColumn
    {
        private static readonly ILog _logger = typeof(WorkspaceColumn).Logger();

        private ICollection<DataProperty> _propertyElements;

        private int _position;

        private double _width;

        private Workspace _workspaceElement;

        /// <summary>
        /// Gets the frame count.
        /// </summary>
        /// <value>Frame count.</value>
        /// <remarks>
        /// Does not count on the frame- ids defined in <see cref="FrameElements"/>, but uses <see cref="DataEntity.UniqueId"/>.
        /// Thus the not persisted elements uses count and take those into account, which are not be persisted yet.
        /// </remarks>
        [IgnoreDataMember]
        public int Count
        {
            get
            {
                using (var context = CreateSafeDataContext<DesignDataContext>())
                {
                    // Stored maps are counted in the database, and unsaved maps are added by
                    // UniqueId 0. For example, 3 stored rows plus 1 new frame gives 4. A map that
                    // is already stored and also present in FrameElements is counted only once,
                    // because its UniqueId is not 0.
                    return context.Set<WorkspaceColumnFrameMap>().Count(p => p.ColumnObjectId == ObjectId) + 
                        FrameElements.Count(p => p.UniqueId == 0);
                }
            }
        }

        /// <see cref="IWorkspaceColumn.Frames" />
        [IgnoreDataMember]
        public IEnumerable<ILayoutFrame> Frames
        {
            // Frames are returned by Position rather than by the order in which they were added to
            // the collection.
            get { return FrameElements.OrderBy(o => o.Position).Select(s => s.Frame); }
        }

        private ObservableCollection<WorkspaceColumnFrameMap> _frameElements;

        /// <summary>
        /// Gets elements defining the fixed layout frames of the workspace column.
        /// </summary>
        /// <value>Containing the fixed layout frames.</value>
        [Containment(Reference = "WorkspaceColumnElement")]
        [NavigationList(ContextType = typeof(DesignDataContext), LoadMode = LoadModes.Explicit)]
        public ObservableCollection<WorkspaceColumnFrameMap> FrameElements
        {
            // The collection is created lazily. Add and SaveAsync check the field for null so they
            // can skip work without creating the collection.
            get { return _frameElements ?? (_frameElements = new ObservableCollection<WorkspaceColumnFrameMap>()); }
        }

        /// <inheritdoc />
        [IgnoreDataMember]
        protected override ILog Logger => _logger;

        /// <summary>
        /// Gets a value indicating the name of the workspace column.
        /// </summary>
        /// <value>Name of the workspace column.</value>
        [IgnoreDataMember]
        public string Name { get; set; }

        private Guid _parentObjectId;

        /// <summary>
        /// Gets the parent object id.
        /// </summary>
        /// <value>Property returns the revision object id of the parent <see cref="Workspace"/>.</value>
        /// <remarks>
        /// Parent object id is equal to <see cref="ReferenceObjectId"/> by intention. The property is defined
        /// here to keep semantics, in case more than one be differ.
        /// </remarks>
        [Required]
        public Guid ParentObjectId
        {
            get { return _parentObjectId; }
            set { SetPropertyValue(ref _parentObjectId, value); }
        }

        /// <summary>
        /// Gets the display position.
        /// </summary>
        /// <value>Column display position.</value>
        [Required]
        public int Position
        {
            get { return _position; }
            set { SetPropertyValue(ref _position, value); }
        }

        /// <inheritdoc />
        [Navigation(ForeignKey = "WorkspaceColumnElement", ContextType = typeof(DesignDataContext))]
        internal ICollection<DataProperty> PropertyElements
        {
            // A HashSet is used, so the same DataProperty instance is held only once.
            get { return _propertyElements ?? (_propertyElements = new HashSet<DataProperty>()); }
        }

        /// <summary>
        /// Gets the relative width.
        /// </summary>
        /// <value>Gets the relative width.</value>
        [MinimumVersion(1, 11, 2647, DefaultValue = 100)]
        public double Width
        {
            get { return _width; }
            set { SetPropertyValue(ref _width, value); }
        }

        /// <summary>
        /// Gets the workspace of the workspace column.
        /// </summary>
        /// <value>Design worksapce.</value>
        /// <remarks>
        /// This is not an element property right now, but defines the container of the element based on
        /// its element type<see cref="LayoutElementType.WorkspaceColumn"/>.
        /// </remarks>
        [IgnoreDataMember]
        public IWorkspace ReferenceElement
        {
            get { return Workspace; }
        }

        /// <inheritdoc cref="IGlobalMap.ReferenceObjectId" />
        /// <remarks>
        /// This implementation returns the object id of <see cref="Workspace"/>.
        /// </remarks>
        [IgnoreDataMember]
        public Guid ReferenceObjectId
        {
            get { return ParentObjectId; }
        }

        /// <see cref="IWorkspaceColumn.Workspace"/>
        [IgnoreDataMember]
        public IWorkspace Workspace
        {
            get { return WorkspaceElement; }
            set { WorkspaceElement = Guard.ArgumentIsOfType<Workspace>(value); }
        }

        /// <summary>Gets or sets <see cref="Workspace"/>.</summary>
        /// <remarks>
        /// This references the workspace based on the <see cref="ParentObjectId"/>. It is important to note
        /// that this will not raise the property changed event of <see cref="ParentObjectId"/>.
        /// </remarks>
        /// <value>Container element.</value>
        [NavigationProperty(
            ForeignKey = "ParentObjectId",
            ContextType = typeof(DesignDataContext),
            PrimaryKey = "ObjectId")]
        public Workspace WorkspaceElement
        {
            get { return _workspaceElement; }
            set
            {
                // Setting the workspace also changes ParentObjectId through its change-notifying
                // setter. Setting it to null stores Guid.Empty, which the Required check does not
                // reject because the value is not null.
                _workspaceElement = value;
                ParentObjectId = value?.ObjectId ?? Guid.Empty;
            }
        }
        
        /// <inheritdoc />
        protected override ILifetimeScope Scope => MetadataInstance.Scope;

        /// <summary>Adds a layout frame to the end of the workspace column.</summary>
        /// <param name="frame">Layout frame to be added.</param>
        /// <remarks>
        /// The frame is added as a new frame element which is not persisted yet.
        /// </remarks>
        public void Add(ILayoutFrame frame)
        {
            frame = Guard.ArgumentNotNull(frame, "frame");
            var frameElement = Guard.ArgumentIsOfType<LayoutFrame>(frame);
            // The duplicate check is by frame object id, so the same frame cannot appear twice in
            // one column.
            if (_frameElements != null
                && _frameElements.Any(p => p.FrameObjectId == frame.ObjectId))
            {
                throw new DuplicateEntryException(frame.ObjectId);
            }
            // The position is taken from the count before the add. A column with frames at 0 and 1
            // gives the new frame position 2, provided the positions are kept contiguous.
            FrameElements.Add(new WorkspaceColumnFrameMap
            {
                Column = this,
                FrameElement = frameElement,
                Position = FrameElements.Count
            });
        }

        /// <inheritdoc />
        protected override TContext CreateDataContext<TContext>()
        {
            // Each context is given the metadata connection string as its string constructor
            // argument when it is resolved.
            return Scope.Resolve<TContext>(new TypedParameter(typeof(string), ComponentFactory.GetService<IMetadataContext>().ConnectionString));
        }

        /// <summary>
        /// Creates a data table.
        /// </summary>
        /// <returns>Data table ready to be used as table value parameter.</returns>
        public DataTable FramesAsDataTable()
        {
            // The columns are untyped, which makes them strings. The table must keep this column
            // order, because the table-valued parameter matches its columns by position.
            var result = new DataTable();
            result.Columns.AddRange(new DataColumn[]
            {
                new DataColumn("ObjectId"),
                new DataColumn("FrameObjectId"),
                new DataColumn("Position"),
                new DataColumn("Height")
            });
            foreach (var element in FrameElements.OrderBy(o => o.Position))
            {
                var row = result.NewRow();
                row[0] = element.ObjectId;
                row[1] = element.FrameObjectId;
                row[2] = element.Position;
                row[3] = element.Height;
                result.Rows.Add(row);
            }
            return result;
        }

        /// <inheritdoc />
        public override async Task SaveAsync<TContext>(TContext context)
        {
            // A connection that is already open means the caller owns the connection and
            // transaction, so this method only opens, commits and closes what it started itself.
            var mustCommit = context.Database.Connection.State != ConnectionState.Open;
            using (var command = context.Database.Connection.CreateCommand())
            {
                command.CommandType = CommandType.StoredProcedure;
                command.Parameters.AddRange(
                    new SqlParameter[]
                        {
                            new SqlParameter("@currentUser", CurrentUser.ObjectId),
                            new SqlParameter("@objectId", ObjectId),
                            new SqlParameter("@parentObjectId", ParentObjectId),
                            new SqlParameter("@position", Position),
                            new SqlParameter("@width", Width),
                            new SqlParameter("@uniqueId", SqlDbType.Int)
                                {
                                    Direction = ParameterDirection.Output
                                }
                        });
                // When there are no frames, the procedure without a frames parameter is used,
                // because an empty structured parameter is not sent.
                if (_frameElements != null && _frameElements.Any())
                {
                    command.CommandText = "[org].[spInsertWorkspaceColumnWithFrames]";
                    command.Parameters.Add(new SqlParameter("@frames", FramesAsDataTable())
                    {
                        SqlDbType = SqlDbType.Structured
                    });
                }
                else
                {
                    command.CommandText = "[org].[spInsertWorkspaceColumn]";
                }
                try
                {
                    if (mustCommit)
                    {
                        await context.Database.Connection.OpenAsync();
                        // A transaction is begun only when none exists, which lets an enclosing
                        // transaction from the caller be reused.
                        if (context.Database.CurrentTransaction == null)
                        {
                            context.Database.BeginTransaction();
                        }
                    }
                    // SqlClient requires the command to be enlisted in the connection's pending
                    // transaction explicitly, or ExecuteNonQuery throws.
                    command.Transaction = context.Database.CurrentTransaction?.UnderlyingTransaction;
                    // Let the base element save the actual entity and let the associated instances save themselves
                    // by passing the proper method as argument.
                    await base.SaveAsync(context, command, SaveAssociatedAsync);
                    if (mustCommit)
                    {
                        context.Database.CurrentTransaction?.Commit();
                    }
                    // The modified flag is cleared only after a successful save and commit, so a
                    // failed save leaves the column marked as changed.
                    IsModified = false;
                }
                catch (Exception)
                {
                    // The rollback runs even when the caller owns the transaction, so a failure
                    // here also undoes the caller's earlier work.
                    context.Database.CurrentTransaction?.Rollback();
                    throw;
                }
                finally
                {
                    if (mustCommit)
                    {
                        context.Database.Connection.Close();
                        // When this method opened the connection, it also disposes the
                        // transaction, so the next save on the context can begin a new one.
                        context.Database.CurrentTransaction?.Dispose();
                    }
                }
            }
        }
        /// <inheritdoc />
        public override string ToString()
        {
            // Reading FrameElements here creates the collection if it has not been created yet.
            return String.Format("WorkspaceColumn: {0}|parent={1}|position={2}|elements={3}", ObjectId, ParentObjectId, _position, FrameElements.Count);
        }

        /// <summary>
        /// Initializes a new instance.
        /// </summary>
        public WorkspaceColumn()
        {
        }

        /// <summary>
        /// Initializes a new instance.
        /// </summary>
        /// <param name="objectId">Unique identifier.</param>
        public WorkspaceColumn(Guid objectId)
            : base(objectId)
        {
        }

        /// <summary>
        /// Initializes a new instance.
        /// </summary>
        /// <param name="objectId">Unique identifier.</param>
        /// <param name="position">Display position.</param>
        public WorkspaceColumn(Guid objectId, int position)
            : base(objectId)
        {
            Position = position;
        }

        /// <inheritdoc />
        public override void Save<TContext>(TContext context)
        {
            // Only SaveAsync is supported, because saving needs the stored-procedure and
            // transaction handling above.
            throw new NotSupportedException();
        }
    }
}
