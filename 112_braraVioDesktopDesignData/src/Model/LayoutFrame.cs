/*
 * Models one layout frame as an Entity Framework entity that owns two ordered child collections,
 * dialog elements and list columns, plus a table link and a translated title. Load resolves an
 * instance from the Autofac scope and reloads it and its children through a design data context.
 * Adding and removing children renumbers Position values densely from zero and queues removed
 * children in deletion lists. Saving writes the frame through a stored procedure, reads back the
 * version and unique id, writes translations and properties, issues DELETE statements for queued
 * removals and then saves each remaining child in position order. When the save opened the
 * connection itself, all of these steps run in one transaction.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Data.Common;
using System.Threading;
using System.Threading.Tasks;
using Autofac;
using braraVio.Common.ComponentModel;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Shared;
using DataProperty = braraVio.Data.Common.Entity.DataProperty;
using braraVio.Desktop.Design.Contracts;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Entity;
using log4net;
using braraVio.Common.Diagnostics;
using TB.ComponentModel;

namespace braraVio.Desktop.Design.Data.Model
{
    /// <summary>
    ///     Represents a frame in an NTier layout tree.
    /// </summary>
    [Table("LayoutFrames")]
    public partial class LayoutFrame : EntityWithProperties, ILayoutFrame
    {
        /// <summary>
        ///     The static logger object
        /// </summary>
        // ReSharper disable once NotNullMemberIsNotInitialized
        private static readonly ILog _logger = typeof (LayoutFrame).Logger();

        /// <summary>
        ///     Prepares the command.
        /// </summary>
        /// <typeparam name="TContext">The type of the context.</typeparam>
        /// <param name="context">The context.</param>
        /// <returns>The prepared command</returns>
        private DbCommand PrepareCommand<TContext>(TContext context)
        {
            // The context must be an Entity Framework DbContext. The command is created on its
            // connection but no transaction is attached here, so each caller sets
            // command.Transaction before executing it.
            var command = Guard.ArgumentIsOfType<System.Data.Entity.DbContext>(context).Database.Connection.CreateCommand();
            command.CommandText = "[org].[spInsertLayoutFrame]";
            command.CommandType = CommandType.StoredProcedure;

            command.Parameters.Clear();
            // Optional values are sent as DBNull.Value because SqlClient omits a parameter whose
            // Value is null instead of sending SQL NULL. The last two parameters are outputs that
            // Save and SaveAsync read back after execution.
            command.Parameters.AddRange(new[]
            {
                new SqlParameter("@currentUser", CurrentUser.ObjectId),
                new SqlParameter("@objectId", ObjectId),
                new SqlParameter("@name", Name),
                new SqlParameter("@staticTitle", (object)StaticTitle ?? DBNull.Value),
                new SqlParameter("@titleExpression", (object)TitleExpression ?? DBNull.Value),
                new SqlParameter("@titleObjectId", (object)TitleObjectId ?? DBNull.Value) { IsNullable = true },
                new SqlParameter("@backgroundImageObjectId", (object)BackgroundImageObjectId ?? DBNull.Value),
                new SqlParameter("@defaultHeight", (object)DefaultHeight ?? DBNull.Value),
                new SqlParameter("@isVisibleWithoutTable", IsVisibleWithoutTable),
                new SqlParameter("@tableObjectId", (object)TableObjectId ?? DBNull.Value),
                new SqlParameter("@layoutVersion", SqlDbType.Int) {Direction = ParameterDirection.Output},
                new SqlParameter("@uniqueId", SqlDbType.Int) {Direction = ParameterDirection.Output}
            });
            // The caller owns the returned command and must dispose it; both save methods wrap it
            // in a using block.
            return command;
        }

        /// <summary>
        ///     The synchronous lock object
        /// </summary>
        private readonly object _syncLock = new object();

        /// <summary>
        ///     Gets a collection of deleted columns.
        /// </summary>
        /// <value>The deleted columns.</value>
        private ICollection<LayoutColumn> DeletedColumns { get; } = new List<LayoutColumn>();
        /// <summary>
        ///     Gets a collection of deleted elements.
        /// </summary>
        /// <value>The deleted elements.</value>
        private ICollection<LayoutElement> DeletedElements { get; } = new List<LayoutElement>();

        /// <summary>
        ///     Initializes a new instance of the <see cref="LayoutFrame" /> class.
        /// </summary>
        public LayoutFrame() : this(Guid.NewGuid())
        {
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="LayoutFrame" /> class.
        /// </summary>
        /// <param name="objectId">The object identifier.</param>
        public LayoutFrame(Guid objectId) : base(objectId)
        {
            // The group is bound to this frame and to the TitleObjectId property.
            // LoadFromDatastore refills it and the save methods persist its Translations.
            TitleTranslations = new TranslationGroup (this,nameof(TitleObjectId));
        }

        /// <summary>
        ///     Collection of dialog elements
        /// </summary>
        private ObservableCollection<LayoutElement> _dialogElements;

        /// <summary>
        ///     Collection of list frame columns.
        /// </summary>
        private ObservableCollection<LayoutColumn> _listColumnElements;

        /// <summary>
        ///     Gets and sets internal values of data type properties.
        /// </summary>
        /// <value>The property elements.</value>
        internal virtual ICollection<DataProperty> PropertyElements => _propertyElements ?? (_propertyElements = new HashSet<DataProperty>());

        /// <summary>
        ///     Collection of values of data type properties.
        /// </summary>
        private ICollection<DataProperty> _propertyElements;

        /// <inheritdoc />
        protected override ILog Logger => _logger;

        /// <summary>
        /// A private backing delegate lets the dialog and column collections forward their change
        /// notifications through one public event.
        /// </summary>
        private event NotifyCollectionChangedEventHandler _collectionChanged;
        /// <inheritdoc />
        public event NotifyCollectionChangedEventHandler CollectionChanged
        {
            add => _collectionChanged += value;
            remove => _collectionChanged -= value;
        }
        /// <inheritdoc />
        protected void OnCollectionChanged(object sender, NotifyCollectionChangedEventArgs args)
        {
            // The original sender is passed through, so subscribers can tell which child
            // collection changed.
            _collectionChanged?.Invoke(sender, args);
        }

        #region Interface implementation

        /// <inheritdoc />
        public int LayoutVersion { get; set;}
        /// <inheritdoc />
        public Guid? TableObjectId
        {
            get => _tableObjectId;
            set
            {
                _tableObjectId = value;
                // The notification is raised for TableDescriptor rather than TableObjectId, so
                // bindings on the descriptor refresh whenever the foreign key changes, including
                // when TableDescriptorElement sets it.
                OnPropertyChanged(nameof(TableDescriptor));
            }
        }
        /// <inheritdoc/>
        public string StaticTitle { get=>_staticTitle; set=> SetPropertyValue(ref _staticTitle, value); }

        /// <summary>
        ///     Switch to avoid unnecessary collection refreshes.
        /// </summary>
        private bool _suppressRefresh;
        /// <summary>
        ///     The table object identifier.
        /// </summary>
        private Guid? _tableObjectId;
        /// <inheritdoc />
        public bool IsVisibleWithoutTable { get; set; }
        /// <inheritdoc />
        public double? DefaultHeight { get; set; }
        /// <inheritdoc />
        public Guid? TitleObjectId { get; set; }
        /// <summary>
        ///     Gets the translations of the title.
        /// </summary>
        public TranslationGroup TitleTranslations { get; }
        /// <summary>
        ///     Gets the title: the current translation, otherwise the static title, otherwise the name.
        /// </summary>
        public string Title => TitleTranslations.CurrentValue ?? (!string.IsNullOrEmpty(_staticTitle) ? _staticTitle : null) ?? Name;
        /// <summary>
        ///     The title expression
        /// </summary>
        private string _titleExpression;
        /// <summary>
        ///     The static title
        /// </summary>
        private string _staticTitle;

        /// <summary>
        ///     The read only status flags. 
        ///     <list type="bullet">
        ///         <item>
        ///             <c>0</c> = not read only
        ///         </item>
        ///         <item>
        ///             <c>1</c> = temporary read only - subject to lock or release.
        ///         </item>
        ///     </list>
        /// </summary>
        private int _readOnly;

        /// <summary>
        ///     Backingfield of <see cref="TableDescriptorElement"/> property.
        /// </summary>
        private TableDescriptor _tableDescriptorElement;

        /// <inheritdoc />
        public Guid? BackgroundImageObjectId { get; set; }
        /// <inheritdoc />
        public string TitleExpression {
            get => _titleExpression;
            set=>SetPropertyValue(ref _titleExpression, value);
        }
        /// <inheritdoc />
        public int UniqueId { get; set; }
        /// <inheritdoc />
        public bool? IsStructuredEntity => false;
        /// <inheritdoc />
        [NotMapped]
        public ITableDescriptor TableDescriptor
        {
            get => TableDescriptorElement;
            // Only the concrete TableDescriptor type passes the guard. Assigning it also updates
            // TableObjectId through the TableDescriptorElement setter.
            set => TableDescriptorElement = Guard.ArgumentIsOfType<TableDescriptor>(value);
        }
        /// <inheritdoc />
        [NotMapped]
        public IOrderedEnumerable<ILayoutColumn> ListColumns => ListColumnElements?.Cast<ILayoutColumn>().OrderBy(o=>o.Position);
        /// <inheritdoc />
        [NotMapped]
        public IOrderedEnumerable<ILayoutElement> DialogChildren => DialogElements.Cast<ILayoutElement>().OrderBy(o => o.Position);

        /// <inheritdoc />
        [NotMapped]
        public ISymbol BackgroundImage { get; set; }
        /// <inheritdoc />
        public ILayoutElement GetElement(Guid objectId)
        {
            // The lookup reads the backing field directly, so it returns null instead of creating
            // the collection when DialogElements has never been accessed or loaded.
            return _dialogElements?.FirstOrDefault(p => p.ObjectId == objectId);
        }
        /// <inheritdoc />
        public ILayoutColumn GetColumn(Guid objectId)
        {
            // Like the element lookup, this reads the backing field and returns null while the
            // column collection has not yet been created.
            return _listColumnElements?.FirstOrDefault(p => p.ObjectId == objectId);
        }
        /// <inheritdoc />
        public ILayoutElement GetElement(int position)
        {
            // Position lookups rely on ReorderElements keeping positions dense from zero, so
            // position n names the n-th element in Position order.
            return _dialogElements?.FirstOrDefault(p => p.Position == position);
        }
        /// <inheritdoc />
        public ILayoutColumn GetColumn(int position)
        {
            // Position n matches the n-th column in Position order, because Add, RemoveColumnById
            // and ReorderColumns renumber columns to 0..Count-1.
            return _listColumnElements?.FirstOrDefault(p => p.Position == position);
        }

        /// <summary>
        /// The collection is created lazily, once, and reused afterwards. Entity Framework's
        /// explicit Collection(...).Load in LoadFromDatastore fills this same instance.
        /// </summary>
        public ObservableCollection<LayoutElement> DialogElements
        {
            get
            {
                if (_dialogElements != null)
                    return _dialogElements;

                _dialogElements = new ObservableCollection<LayoutElement>();
                // Hooking the handler here makes every insert, remove or reset on the dialog
                // elements raise the frame's CollectionChanged event.
                _dialogElements.CollectionChanged += OnCollectionChanged;
                return _dialogElements;
            }
        }

        public void Add(ILayoutElement element)
        {
            element = Guard.ArgumentNotNull(element, nameof(element));
            var position = element.Position;
            // A Position of 0 is treated as unset and becomes -1, the same convention as the
            // column overload, where a negative position means append.
            if (position == 0)
                position = -1;

            Add(element, position);
        }

        /// <inheritdoc />
        public void Add(ILayoutColumn column)
        {
            // The argument is checked for null and then reassigned from the guard's result before
            // its Position is read.
            column = Guard.ArgumentNotNull(column, nameof(column));
            var position = column.Position;
            // A column whose Position is 0 is appended, not placed first. For example, with three
            // columns a new column at Position 0 becomes -1 and the positional overload clamps it
            // to index 3. To insert at the front, call Add(column, 0) directly.
            if (position == 0)
                position = -1;

            Add(column, position);
        }

        /// <inheritdoc />
        public void Add(ILayoutColumn column, int position)
        {
            // Only concrete LayoutColumn instances are accepted, because ContainerElement and the
            // typed collection need the entity type.
            var entry = Guard.ArgumentIsOfType<LayoutColumn>(column);
            // Refresh is requested only when the column collection does not exist yet and
            // refreshing has not been switched off through SuppressRefresh.
            if (_listColumnElements == null && !_suppressRefresh)
                Refresh(true);

            // A column whose ObjectId already belongs to this frame's column list raises
            // DuplicateEntryException before anything is changed.
            if (_listColumnElements != null && _listColumnElements.Any(p => p.FrameObjectId == ObjectId && p.ObjectId == entry.ObjectId))
                throw new DuplicateEntryException(entry.ObjectId);

            // The lock serializes concurrent Add calls on this frame. The temporary read-only flag
            // is raised for the insert and cleared in finally, even when Insert or the reorder
            // throws.
            lock (_syncLock)
            {
                SetReadonly(true);
                try
                {
                    entry.ContainerElement = this;
                    // An out-of-range or negative position is clamped to append. For example, with
                    // a Count of 3, both 7 and -1 become 3.
                    if (position > ListColumnElements.Count || position < 0)
                        position = ListColumnElements.Count;

                    entry.Position = position;
                    ListColumnElements.Insert(position, entry);
                    // Positions are renumbered by a stable sort on Position. For example, with
                    // columns at 0, 1 and 2, inserting at 1 places the new column before the old
                    // one in collection order. The tie at Position 1 therefore resolves to the new
                    // column, giving new 1, old 1 becomes 2 and old 2 becomes 3.
                    ReorderColumns();
                }
                finally
                {
                    SetReadonly(false);
                }
            }
        }

        /// <inheritdoc />
        public virtual ObservableCollection<LayoutColumn> ListColumnElements
        {
            get
            {
                if (_listColumnElements != null)
                    return _listColumnElements;

                _listColumnElements = new ObservableCollection<LayoutColumn>();
                // The lambda forwards straight to the private event delegate, with the same effect
                // as OnCollectionChanged for dialog elements.
                _listColumnElements.CollectionChanged += (sender, args) => _collectionChanged?.Invoke(sender, args);
                return _listColumnElements;
            }
        }

        /// <inheritdoc />
        [ForeignKey(nameof(TableObjectId))]
        internal virtual TableDescriptor TableDescriptorElement
        {
            get => _tableDescriptorElement;
            set
            {
                _tableDescriptorElement = value;
                // Setting the descriptor keeps the foreign key in step, so null clears
                // TableObjectId. That setter in turn raises the TableDescriptor change
                // notification.
                TableObjectId = value?.ObjectId;
            }
        }

        #endregion

        /// <inheritdoc />
        protected override ILifetimeScope Scope => ((IContextBase)MetadataInstance).Scope;

        /// <inheritdoc />
        protected override TContext CreateDataContext<TContext>()
        {
            // Data contexts are resolved from the lifetime scope of the metadata instance, so
            // their registration and lifetime come from that scope.
            return Scope.Resolve<TContext>();
        }

        /// <summary>
        ///     Loads the instance from persitent data store.
        /// </summary>
        /// <param name="objectId">The object identifier.</param>
        /// <param name="recursive">if set to <c>true</c> [recursive].</param>
        /// <returns>ILayoutFrame.</returns>
        public static ILayoutFrame Load(Guid objectId, bool recursive = false)
        {
            // The Guid is passed as a TypedParameter so the container can use the Guid
            // constructor. A null result or a resolved type that does not derive from LayoutFrame
            // fails the pattern and leads to the InvalidCastException.
            if (ComponentFactory.CurrentScope.Resolve<ILayoutFrame>(new TypedParameter(typeof(Guid),objectId)) is LayoutFrame elem)
            {
                return elem.LoadFromDatastore (objectId, recursive);
            }

            throw new InvalidCastException("Only types deriving from class LayoutFrame can be loaded");
        }

        /// <summary>
        ///     Loads the instance from persitent data store.
        /// </summary>
        /// <param name="objectId">The object identifier.</param>
        /// <param name="recursive">if set to <c>true</c> [recursive].</param>
        /// <returns>ILayoutFrame.</returns>
        protected virtual ILayoutFrame LoadFromDatastore(Guid objectId, bool recursive = false)
        {
            // Pending deletions are discarded on load, so children removed before a reload are not
            // deleted by a later save.
            DeletedColumns.Clear();
            DeletedElements.Clear();

            using (var context = this.CreateSafeDataContext<DesignDataContext>()) 
            {
                // Attaching the instance as Unchanged and then calling Reload overwrites its
                // scalar properties with the database row for its ObjectId.
                context.Entry (this).State = System.Data.Entity.EntityState.Unchanged;
                context.Entry (this).Reload ();
                context.Entry(this).Reference(r => r.TableDescriptorElement).Load();
                // The descriptor and the columns are loaded explicitly into the existing reference
                // and collection while the context is still open.
                context.Entry(this).Collection(c => c.ListColumnElements).Load();

                // The translations are cleared before refilling so that repeated loads do not
                // accumulate entries. They are reloaded only when a TitleObjectId exists, matching
                // on ReferenceObjectId.
                TitleTranslations.Clear();

                if (TitleObjectId != null)
                {
                    TitleTranslations.AddGroup(context.Translations.Where(p => p.ReferenceObjectId == TitleObjectId));
                }

                // Each column loads its own descendants with the same context before that context
                // is disposed.
                foreach (var column in ListColumnElements)
                    column.LoadDescendants(context);

                context.Entry(this).Collection(c => c.DialogElements).Load();
                foreach (var element in DialogElements)
                {
                    // Each dialog element receives the translations whose ReferenceObjectId equals
                    // its TranslationsObjectId.
                    element.Translations.AddGroup(context.Translations.Where(p => p.ReferenceObjectId == element.TranslationsObjectId));
                }

                // A non-recursive load stops here, before the nested containers are expanded and
                // before IsModified is set to false.
                if (!recursive)
                    return this;

                // Only LayoutContainer elements have descendants, and they are loaded with
                // recursive set to true, so the whole subtree is filled.
                foreach (var dialogElement in DialogElements.OfType<LayoutContainer>())
                {
                    dialogElement.LoadDescendants(context,true);
                }
            }

            IsModified = false;
            return this;
        }

        /// <inheritdoc />
        public void Refresh(bool enforceRefresh = false)
        {
        }

        /// <inheritdoc />
        public void RemoveColumnById(Guid columnObjectId)
        {
            // An unknown id, or a column collection that has not been created, makes the call a
            // no-op.
            if (!(_listColumnElements?.FirstOrDefault(p => p.ObjectId == columnObjectId) is LayoutColumn elem))
                return;

            _listColumnElements.Remove(elem);

            // Already ByID?
            if ((from p in DeletedColumns where p.ObjectId == columnObjectId select p).All(p => p.ObjectId != columnObjectId))
            {
                // The removed column is queued so that the next save issues a DELETE for it.
                DeletedColumns.Add(elem);
            }

            // The remaining columns are renumbered. For example, removing the column at 1 from 0,
            // 1 and 2 leaves positions 0 and 1.
            ReorderColumns();
        }

        /// <inheritdoc />
        public void RemoveDialogElementById(Guid elementObjectId)
        {
            // An unknown id, or a dialog collection that has not been created, makes the call a
            // no-op.
            if (!(_dialogElements?.FirstOrDefault(p => p.ObjectId == elementObjectId) is LayoutElement elem))
                return;

            _dialogElements.Remove(elem);

            // Already ByID?
            if ((from p in DeletedElements where p.ObjectId == elementObjectId select p).All(p => p.ObjectId != elementObjectId))
            {
                // The removed element is queued so that the next save deletes its row from
                // LayoutElements.
                DeletedElements.Add(elem);
            }

            // The remaining elements are renumbered densely from zero, in the same way as columns.
            ReorderElements();
        }

        /// <summary>
        ///     Sets a temporary read-only status/
        /// </summary>
        /// <param name="value"><c>true</c> to set readonly</param>
        private void SetReadonly(bool value) {
            // Interlocked.Exchange stores the flag atomically, with 1 meaning read-only and 0
            // meaning editable, so other threads see the new value.
            Interlocked.Exchange(ref _readOnly, value ? 1 : 0);
        }

        /// <summary>
        ///     Reorders the element in the collection after position property was changed.
        /// </summary>
        public void ReorderColumns()
        {
            if(_listColumnElements == null)
                return;

            var pos = 0;
            // Only Position values change here; the collection's index order stays as it is, which
            // is why ListColumns sorts by Position. The sort is materialized first, so the loop
            // runs over a fixed ordering. For example, positions 2, 5 and 9 become 0, 1 and 2, and
            // ties keep their collection order.
            foreach (var elem in _listColumnElements.OrderBy(p => p.Position).ToList())
            {
                elem.Position = pos++;
            }
        }

        /// <summary>
        ///     Reorders the element in the collection after position property was changed.
        /// </summary>
        public void ReorderElements()
        {
            if(_dialogElements == null)
                return;

            var pos = 0;
            // Elements get the same dense renumbering. For example, positions 3 and 3 and 8 become
            // 0, 1 and 2 in collection order for the tie.
            foreach (var elem in _dialogElements.OrderBy(p => p.Position).ToList())
            {
                elem.Position = pos++;
            }
        }

        /// <inheritdoc />
        public void ResetToDefault()
        {
            // Resetting a frame is not available; every call throws.
            throw new NotSupportedException();
        }

        /// <inheritdoc />
        public void Save ()
        {
            // The parameterless save uses DesignDataContext as the context type.
            Save<DesignDataContext> ();
        }

        /// <inheritdoc />
        public override void Save<TContext>(TContext context)
        {
            // ReSharper disable once SuspiciousTypeConversion.Global
            var dataContext = Guard.ArgumentIsOfType<System.Data.Entity.DbContext>(context);
            // When the connection is already open, this call joins whatever transaction the caller
            // holds and leaves commit, rollback and closing to the caller. Otherwise it owns the
            // connection and the transaction.
            var closeOnExit = dataContext.Database.Connection.State != ConnectionState.Open;

            using (var command = PrepareCommand (dataContext))
            {
                try
                {
                    if (closeOnExit)
                    {
                        dataContext.Database.Connection.Open ();
                        // The transaction is started through Entity Framework, so
                        // CurrentTransaction exposes it to the raw commands and to SaveChanges.
                        dataContext.Database.BeginTransaction ();
                    }
                    // SqlClient requires a command on a connection with a pending transaction to
                    // carry that transaction, so the raw ADO.NET command is enlisted explicitly.
                    command.Transaction = dataContext.Database.CurrentTransaction?.UnderlyingTransaction;
                     // ReSharper disable once AccessToDisposedClosureSuspicionMsg
                    command.ExecuteNonQuery ();
                    
                    // The output values are converted with To<int>; a missing or null output
                    // yields 0.
                    LayoutVersion = command.Parameters["@layoutVersion"]?.Value?.To<int>() ?? 0;
                    UniqueId = command.Parameters["@uniqueId"]?.Value?.To<int>() ?? 0;

                    // Title translations are written only when the context is a DesignDataContext.
                    if (dataContext is DesignDataContext designContext)
                    {
                        designContext.SaveTranslationGroup(TitleTranslations.Translations);
                    }

                    InternalDataProperties?.Save(dataContext);
                    // SaveChanges flushes the entity changes tracked by the context after the
                    // stored procedure has written the frame row.
                    context.SaveChanges ();

                    // Queued deletions run before the surviving children are saved.
                    DropDeletedColumns(dataContext);
                    DropDeletedElements(dataContext);

                    if (_dialogElements != null) {
                        // Dialog elements are saved in Position order, and then columns are saved
                        // in Position order.
                        foreach (var element in _dialogElements.OrderBy (p => p.Position)) {
                            element.Save (dataContext);
                        }
                    }

                    if (_listColumnElements != null)
                    {
                        foreach (var element in _listColumnElements.OrderBy(p => p.Position))
                        {
                            element.Save (dataContext);
                        }
                    }

                    if (closeOnExit) {
                        command.Transaction?.Commit ();
                    }
                } catch {
                    // Any failure rolls back the transaction attached to the command and rethrows
                    // the original exception.
                    command.Transaction?.Rollback ();

                    throw;
                } finally {
                    if (closeOnExit) {
                        dataContext.Database.Connection.Close ();
                        // The connection is closed and the transaction disposed only when this
                        // call opened them.
                        dataContext.Database.CurrentTransaction?.Dispose ();
                    }
                }
            }

            // IsModified is cleared only after the save succeeds, because a rethrown exception
            // skips this line.
            IsModified = false;
        }

        /// <inheritdoc />
        public override async Task SaveAsync<TContext>(TContext context) {
            // ReSharper disable once SuspiciousTypeConversion.Global
            var dataContext = Guard.ArgumentIsOfType<DesignDataContext>(context);
            // Unlike the synchronous Save, which accepts any DbContext, this overload requires a
            // DesignDataContext.
            var closeOnExit = dataContext.Database.Connection.State != ConnectionState.Open;

            using (var command = PrepareCommand (dataContext))
            {
                try
                {
                    if (closeOnExit)
                    {
                        await dataContext.Database.Connection.OpenAsync();
                        // The connection opens asynchronously, but the transaction is begun
                        // synchronously through Entity Framework.
                        dataContext.Database.BeginTransaction();
                    }

                    // The command is enlisted in the current Entity Framework transaction, as in
                    // Save.
                    command.Transaction = dataContext.Database.CurrentTransaction?.UnderlyingTransaction;

                    await command.ExecuteNonQueryAsync ();
                    
                    LayoutVersion = command.Parameters["@layoutVersion"]?.Value?.To<int>() ?? 0;
                    UniqueId = command.Parameters["@uniqueId"]?.Value?.To<int>() ?? 0;

                    // Like the synchronous Save, this path also writes the title translations.
                    // It skips context.SaveChanges and only saves InternalDataProperties when it
                    // is not null.
                    await dataContext.SaveTranslationGroupAsync(TitleTranslations.Translations);

                    // The data properties are saved asynchronously and only when they exist.
                    if (InternalDataProperties != null)
                    {
                        await InternalDataProperties.SaveAsync(dataContext);
                    }

                    // Deletions again run before the remaining children are saved.
                    await DropDeletedColumnsAsync(dataContext);
                    await DropDeletedElementsAsync(dataContext);

                    if (_dialogElements != null) {
                        foreach (var element in _dialogElements.OrderBy (p => p.Position)) {
                            // Children are awaited one at a time in Position order, so their
                            // writes reach the shared connection in sequence.
                            await element.SaveAsync (dataContext);
                        }
                    }

                    if (_listColumnElements != null)
                    {
                        foreach (var element in _listColumnElements.OrderBy(p => p.Position))
                        {
                            await element.SaveAsync (dataContext);
                        }
                    }

                    if (closeOnExit) {
                        command.Transaction?.Commit ();
                    }
                } catch {
                    // Any failure rolls back the transaction attached to the command and rethrows
                    // the original exception.
                    command.Transaction?.Rollback ();

                    throw;
                } finally {
                    if (closeOnExit) {
                        dataContext.Database.Connection.Close ();
                        dataContext.Database.CurrentTransaction?.Dispose ();
                    }
                }
            }

            // The modified flag is reset only after a successful save.
            IsModified = false;
        }

        /// <summary>
        ///     Drops the deleted columns from the data base.
        /// </summary>
        /// <param name="context">The context.</param>
        private void DropDeletedColumns (System.Data.Entity.DbContext context)
        {
            // With nothing queued, no command is created.
            if (!DeletedColumns.Any())
                return;

            using (var command = context.Database.Connection.CreateCommand ()) {
                command.CommandType = CommandType.Text;
                command.CommandText = "DELETE FROM [org].[LayoutColumns] WHERE [ObjectId] = @p0";
                command.Transaction = context.Database.CurrentTransaction?.UnderlyingTransaction;
                                
                // One parameterized command is reused for every queued column; only the @p0 value
                // changes, giving one round trip per column.
                command.Parameters.Add (new SqlParameter("@p0",SqlDbType.UniqueIdentifier));
                
                foreach (var column in DeletedColumns) {
                    command.Parameters["@p0"].Value = column.ObjectId;
                    command.ExecuteNonQuery ();
                }
            }
        }

        /// <summary>
        ///     An asynchronous method to drop the deleted columns from the data base.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <returns>Task.</returns>
        private async Task DropDeletedColumnsAsync (System.Data.Entity.DbContext context)
        {
            if (!DeletedColumns.Any())
                return;

            using (var command = context.Database.Connection.CreateCommand ()) {
                command.CommandType = CommandType.Text;
                command.CommandText = "DELETE FROM [org].[LayoutColumns] WHERE [ObjectId] = @p0";
                command.Transaction = context.Database.CurrentTransaction?.UnderlyingTransaction;
                
                command.Parameters.Add (new SqlParameter("@p0",SqlDbType.UniqueIdentifier));
                
                foreach (var column in DeletedColumns) {
                    command.Parameters["@p0"].Value = column.ObjectId;
                    // ReSharper disable MethodSupportsCancellation
                    await command.ExecuteNonQueryAsync ();
                    // ReSharper restore MethodSupportsCancellation
                }
            }
        }

        /// <summary>
        ///     Drops the deleted elements (children and their descendants) from the data base.
        /// </summary>
        /// <param name="context">The context.</param>
        private void DropDeletedElements (System.Data.Entity.DbContext context)
        {
            if (!DeletedElements.Any())
                return;

            using (var command = context.Database.Connection.CreateCommand ()) {
                command.CommandType = CommandType.Text;
                // The statement deletes only the row with the matching ObjectId.
                command.CommandText = "DELETE FROM [org].[LayoutElements] WHERE [ObjectId] = @p0";
                command.Transaction = context.Database.CurrentTransaction?.UnderlyingTransaction;
                                
                // The same single-parameter command is reused for each queued element.
                command.Parameters.Add (new SqlParameter("@p0",SqlDbType.UniqueIdentifier));
                
                foreach (var element in DeletedElements) {
                    command.Parameters["@p0"].Value = element.ObjectId;
                    command.ExecuteNonQuery ();
                }
            }
        }

        /// <summary>
        ///     An asynchronous method to drops the deleted elements (children and their descendants) from the data base.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <returns>Task.</returns>
        private async Task DropDeletedElementsAsync (System.Data.Entity.DbContext context)
        {
            if (!DeletedElements.Any())
                return;

            using (var command = context.Database.Connection.CreateCommand ()) {
                command.CommandType = CommandType.Text;
                command.CommandText = "DELETE FROM [org].[LayoutElements] WHERE [ObjectId] = @p0";
                command.Transaction = context.Database.CurrentTransaction?.UnderlyingTransaction;
                                
                // The command is reused with a new @p0 value for each queued element, executed one
                // after another.
                command.Parameters.Add (new SqlParameter("@p0",SqlDbType.UniqueIdentifier));
                
                foreach (var element in DeletedElements) {
                    command.Parameters["@p0"].Value = element.ObjectId;
                    // ReSharper disable MethodSupportsCancellation
                    await command.ExecuteNonQueryAsync ();
                    // ReSharper restore MethodSupportsCancellation
                }
            }
        }

        /// <summary>
        /// The previous state is returned so that callers can restore it after a batch, for example
        /// var old = SuppressRefresh(true); then add columns; then SuppressRefresh(old). The flag
        /// affects only the Refresh call in Add(column, position).
        /// </summary>
        public bool SuppressRefresh(bool suppress)
        {
            var previousState = _suppressRefresh;
            _suppressRefresh = suppress;

            return previousState;
        }

        /// <inheritdoc />
        public override string ToString()
        {
            // Reading Count goes through the DialogElements and ListColumnElements getters, which
            // create empty collections if none exist. An example result is "LayoutFrame: {id}
            // [Main] items=2|list=3".
            return $"LayoutFrame: {ObjectId} [{Name}] items={DialogElements.Count}|list={ListColumnElements.Count}";
        }
        /// <summary>
        /// Finalizes an instance of the <see cref="LayoutFrame"/> class.
        /// </summary>
        ~LayoutFrame ()
        {
            // Clearing the dialog and column collections raises Reset notifications through the
            // frame's CollectionChanged event, as any Clear on them would.
            _dialogElements?.Clear ();
            _listColumnElements?.Clear ();
            _propertyElements?.Clear ();
        }
    }
}
