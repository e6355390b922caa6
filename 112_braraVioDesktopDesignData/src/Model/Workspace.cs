/*
 * Persists a workspace and its ordered columns through Entity Framework, with a symbol that is
 * loaded on first use and a set of deleted columns that are kept until the next save. Load and
 * LoadAsync either attach and reload this instance or run one eager query that returns a separate
 * instance. SuspendPropertyChanged stays true for the whole load, and Count checks it so that it
 * doesn't query the database while loading. The synchronous save commits pending column deletions
 * in its own context first, then sets entity states on the caller's context for the workspace and
 * each column.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data;
using System.Data.Common;
using System.Data.Entity;
using System.Data.SqlClient;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Design.Contracts;
using braraVio.Desktop.Design.Contracts;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Collections;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Entity;
using Autofac;
using Autofac.Core;
using log4net;

namespace braraVio.Desktop.Design.Data.Model {

    public partial class Workspace : TitledEntity, IWorkspace, IVersionedLayout {
        
        /// <summary>
        /// One logger is shared by every instance and exposed through the Logger override.
        /// </summary>
        private static readonly ILog _logger = typeof(Workspace).Logger();
        private int _layoutVersion;
        private ICollection<DataProperty> _propertyElements;
        private Guid? _symbolObjectId;
        private Symbol _symbolElement;
        private string _viewStateExpression;
        /// <summary>
        /// Created on first access in ColumnElements so that the change handler is always attached
        /// before any column is added.
        /// </summary>
        private ObservableCollection<WorkspaceColumn> _columnElements;
        /// <summary>
        /// Columns queued for deletion. They are removed from the database at the next save and the
        /// set is cleared after that.
        /// </summary>
        private HashSet<IWorkspaceColumn> _deletedColumns;

        /// <summary>
        /// Returns a sorted copy, so changing the list does not change the workspace. If no column
        /// collection exists yet, it gives an empty list and does not create one.
        /// </summary>
        public IEnumerable<IWorkspaceColumn> Columns => _columnElements?.OrderBy(o => o.Position).ToList() ?? new List<WorkspaceColumn>();

        internal ICollection<WorkspaceColumn> ColumnElements {
            get {
                if(_columnElements != null) {
                    return _columnElements;
                }
                _columnElements = new ObservableCollection<WorkspaceColumn>();
                // Every add, remove or reset marks the workspace modified, including additions
                // made by AddFromDatastore.
                _columnElements.CollectionChanged += (sender, args) => IsModified = true;
                return _columnElements;
            }
        }

        /// <summary>
        /// While property changes are suspended, the count uses only in-memory columns. Otherwise
        /// it counts stored rows, adds unsaved columns and subtracts pending deletions. For
        /// example, 5 stored, 2 new and 1 deleted gives 6. Each call outside a load opens a context
        /// and runs a query.
        /// </summary>
        public Int32 Count {
            get {
                if(SuspendPropertyChanged) {
                    return ColumnElements.Count - DeletedColumns.Count;
                }
                using(var context = CreateSafeDataContext<DesignDataContext>()) {
                    return context.Set<WorkspaceColumn>().Count(p => p.ParentObjectId == ObjectId) +
                        ColumnElements.Count(p => p.UniqueId == 0) -
                        DeletedColumns.Count;
                }
            }
        }

        protected HashSet<IWorkspaceColumn> DeletedColumns => _deletedColumns ?? (_deletedColumns = new HashSet<IWorkspaceColumn>());

        public Int32 LayoutVersion {
            get { return _layoutVersion; }
            set { SetPropertyValue(ref _layoutVersion, value); }
        }
        
        protected override ILog Logger => _logger;
        public String Name { get; set; }

        /// <summary>
        /// Created on first access as a HashSet.
        /// </summary>
        internal virtual ICollection<DataProperty> PropertyElements => _propertyElements ?? (_propertyElements = new HashSet<DataProperty>());

        public ISymbol Symbol {
            get { return SymbolElement; }
            set {
                SymbolElement = value == null ? null : value.ArgumentIsOfType<Symbol>();
            }
        }

        /// <summary>
        /// When only the id is known, the symbol is loaded through a short-lived context. A null or
        /// empty id leaves it null. If no row matches, the value stays null and the next read
        /// queries again.
        /// </summary>
        public Symbol SymbolElement {
            get {
                if(_symbolElement != null) {
                    return _symbolElement;
                }
                if(_symbolObjectId != null && _symbolObjectId != Guid.Empty) {
                    using(var context = CreateSafeDataContext<DesignDataContext>()) {
                        _symbolElement = context.Symbols.FirstOrDefault(p => p.ObjectId == SymbolObjectId);
                    }
                }
                return _symbolElement;
            }
            set {
                _symbolElement = value;
                // Keeps the id in step with the element, and setting null clears both.
                SymbolObjectId = value?.ObjectId;
            }
        }

        public Guid? SymbolObjectId {
            get { return _symbolObjectId; }
            // Raises the change notification under the name Symbol, so bindings to Symbol refresh
            // when the id changes.
            set { SetPropertyValue(ref _symbolObjectId, value, nameof(Symbol)); }
        }

        public String ViewStateExpression {
            get { return _viewStateExpression; }
            set { SetPropertyValue(ref _viewStateExpression, value); }
        }

        protected override ILifetimeScope Scope => MetadataInstance.Scope;

        /// <summary>
        /// Rejects a second column with the same ObjectId by throwing DuplicateEntryException
        /// before anything is added, then links the column back to this workspace.
        /// </summary>
        internal void AddFromDatastore(WorkspaceColumn column) {
            var entry = ColumnElements.FirstOrDefault(p => p.ObjectId == column.ObjectId);
            if(entry != null) {
                throw new DuplicateEntryException(entry.ObjectId);
            }
            ColumnElements.Add(column);
            column.WorkspaceElement = this;
        }

        public IWorkspaceColumn CreateColumn() {
            var entry = Scope.Resolve<WorkspaceColumn>();
            entry.Workspace = this;
            // Assigning Workspace can mark the column modified, so the flag is cleared afterward
            // and the new column starts clean.
            entry.IsModified = false;
            return entry;
        }

        protected override TContext CreateDataContext<TContext>() {
            // Each context is resolved from the scope, with the metadata connection string passed
            // as a typed String parameter.
            return Scope.Resolve<TContext>(new TypedParameter(typeof(String), ComponentFactory.GetService<IMetadataContext>().ConnectionString));
        }

        public String CreateSymbolName() => CreateSymbolName(ObjectId);

        /// <summary>
        /// Builds a name of the form Workspace.&lt;id&gt;.Symbol, with the id formatted by
        /// ToStringWithoutBraces.
        /// </summary>
        public static String CreateSymbolName(Guid workspaceObjectId) => $"Workspace.{workspaceObjectId.ToStringWithoutBraces()}.Symbol";

        /// <summary>
        /// When lazy connect is on, the connection is opened explicitly so all queries share it,
        /// and the finally block closes it and restores change notification even if loading throws.
        /// </summary>
        internal IWorkspace Load(Guid objectId, Boolean recursive = false) {
            using(var context = CreateSafeDataContext<DesignDataContext>()) {
                try {
                    SuspendPropertyChanged = true;
                    if(context.UseLazyConnect) {
                        context.Database.Connection.Open();
                    }
                    if(context.FavorSimpleQueries) {
                        // Entity Framework will not attach an entity while another instance with
                        // the same key is tracked, so any tracked copy is detached first.
                        var loaded = context.Set<Workspace>().Local.FirstOrDefault(p => p.ObjectId == objectId);
                        if(loaded != null) {
                            context.Entry(loaded).State = EntityState.Detached;
                        }
                        context.Set<Workspace>().Attach(this);
                        // Reload overwrites this instance's scalar values with the stored row.
                        context.Entry(this).Reload();
                        context.Entry(this).Reference(r => r.SymbolElement).Load();
                        LoadFromDatastore(context);
                        // A recursive load fetches columns, then each column's frames, then each
                        // frame's FrameElement, one query per navigation.
                        if(recursive) {
                            context.Entry(this).Collection(c => c.ColumnElements).Load();
                            foreach(var column in ColumnElements) {
                                context.Entry(column).Collection(c => c.FrameElements).Load();
                                foreach(var frame in column.FrameElements) {
                                    context.Entry(frame).Reference(r => r.FrameElement).Load();
                                }
                            }
                        }
                        return this;
                    }
                    // This path returns a different tracked instance, or null when no row matches,
                    // while LoadFromDatastore(context) still runs on this instance.
                    var result = context.Workspaces.Include(i => i.SymbolElement).Include(i => i.ColumnElements.Select(s => s.FrameElements.Select(ss => ss.FrameElement))).FirstOrDefault(p => p.ObjectId == objectId);
                    LoadFromDatastore(context);
                    return result;
                }
                finally {
                    if(context.UseLazyConnect) {
                        context.Database.Connection.Close();
                    }
                    SuspendPropertyChanged = false;
                }
            }
        }

        public async Task<IWorkspace> LoadAsync(Guid objectId, Boolean recursive = false) {
            using(var context = CreateSafeDataContext<DesignDataContext>()) {
                try {
                    SuspendPropertyChanged = true;
                    if(context.UseLazyConnect) {
                        await context.Database.Connection.OpenAsync();
                    }
                    if(context.FavorSimpleQueries) {
                        var loaded = context.Set<Workspace>().Local.FirstOrDefault(p => p.ObjectId == objectId);
                        if(loaded != null) {
                            context.Entry(loaded).State = EntityState.Detached;
                        }
                        context.Set<Workspace>().Attach(this);
                        await context.Entry(this).ReloadAsync();
                        await context.Entry(this).Reference(r => r.SymbolElement).LoadAsync();
                        await LoadFromDatastoreAsync(context);
                        if(recursive) {
                            // Unlike the synchronous path, a single query loads the columns with
                            // their frames and frame elements included.
                            await context.Entry(this).Collection(c => c.ColumnElements).Query().Include(i => i.FrameElements.Select(s => s.FrameElement)).LoadAsync();
                        }
                        return this;
                    }
                    var result = await context.Workspaces.Include(i => i.SymbolElement).Include(i => i.ColumnElements.Select(s => s.FrameElements.Select(ss => ss.FrameElement))).FirstOrDefaultAsync(p => p.ObjectId == objectId);
                    await LoadFromDatastoreAsync(context);
                    return result;
                }
                finally {
                    if(context.UseLazyConnect) {
                        context.Database.Connection.Close();
                    }
                    SuspendPropertyChanged = false;
                }
            }
        }

        public IWorkspace LoadFromDatastore() {
            // Loads recursively and returns the loaded instance, or this instance when no row
            // matches.
            return Load(ObjectId, true) ?? this;
        }

        /// <summary>
        /// Null is rejected here. Removal then goes through the overload that takes the column's
        /// ObjectId.
        /// </summary>
        public Boolean Remove(IWorkspaceColumn column) => Remove(column.ArgumentNotNull(nameof(column)).ObjectId);

        /// <summary>
        /// Closes the gap after a removal. With positions 0, 2, 3 left after removing 1, a call
        /// with 1 renumbers 2 and 3 to 1 and 2.
        /// </summary>
        private void ReorderPositions(Int32 position) {
            var items = ColumnElements.Where(p => p.Position > position).OrderBy(o => o.Position).ToArray();
            for(var i = 0; i < items.Length; i++) {
                items[i].Position = position + i;
            }
        }

        public void Save() {
            Save<DesignDataContext>();
        }

        public override void Save<TContext>(TContext context) {
            // Deletions are committed through their own context before the caller's context is
            // saved, so they persist whatever happens to the later save.
            if(_deletedColumns != null && _deletedColumns.Any()) {
                using(var innerContext = CreateDataContext<DesignDataContext>()) {
                    foreach(WorkspaceColumn entry in _deletedColumns) {
                        innerContext.Entry(entry).State = EntityState.Deleted;
                    }
                    innerContext.SaveChanges();
                }
                _deletedColumns.Clear();
            }
            // A UniqueId of 0 means the workspace has never been stored, so it and every loaded
            // column are marked Added.
            if(UniqueId == 0) {
                context.Entry(this).State = EntityState.Added;
                if(_columnElements != null && _columnElements.Any()) {
                    foreach(var column in ColumnElements) {
                        context.Entry(column).State = EntityState.Added;
                    }
                }
            }
            else {
                // Columns are only examined when the workspace itself is modified. Added and
                // removed columns set that flag through the collection handler.
                if(IsModified) {
                    context.Entry(this).State = EntityState.Modified;
                    foreach(var column in ColumnElements) {
                        // Unsaved columns are added, flagged columns are updated and the rest are
                        // left unchanged. Each column's flag is then cleared.
                        context.Entry(column).State = column.UniqueId == 0
                            ? EntityState.Added
                            : column.IsModified
                                ? EntityState.Modified
                                : EntityState.Unchanged;
                        column.IsModified = false;
                    }
                }
                else {
                    context.Entry(this).State = EntityState.Unchanged;
                }
            }
            Properties.Save();
            IsModified = false;
        }

        /// <summary>
        /// Reading Count here may query the database when property changes are not suspended.
        /// </summary>
        public override String ToString() => $"Workspace: {ObjectId}|title={Title}|count={Count}|local={ColumnElements.Count}";

        public Workspace() { }

        public Workspace(Guid objectId) : base(objectId) {}

        /// <summary>
        /// Runs one text command that deletes every stored column of the workspace and records the
        /// current user as ModifiedBy. ADO.NET requires the connection to be open before
        /// ExecuteNonQueryAsync.
        /// </summary>
        private static async Task ClearExistingWorkspaceAsync(Guid workspaceObjectId, DataContextBase context) {
            var command = context.Database.Connection.CreateCommand();
            command.CommandText = @"DELETE FROM [org].[WorkspaceColumns] WHERE [ParentObjectId] = @p1" + Environment.NewLine +
                                            @"UPDATE [org].[Workspaces] SET [ModifiedBy] = @p2 WHERE [ObjectId] = @p1";
            command.CommandType = CommandType.Text;
            command.Parameters.Add(new SqlParameter("@p1", workspaceObjectId));
            command.Parameters.Add(new SqlParameter("@p2", context.CurrentUser.ObjectId));
            await command.ExecuteNonQueryAsync();
        }

        protected override String TryEvaluateText(String expression, String fallback) {
            // Looks for a translation by exact UI culture name, then by the two-letter language
            // prefix, then by parsing the expression, and otherwise returns the fallback. For
            // example, with UI culture de-AT and only a de-DE translation, the prefix de matches.
            String text = TitleTranslations.FirstOrDefault(p => p.Culture == Thread.CurrentThread.CurrentUICulture.Name)?.Value;
            if(text == null) {
                text = TitleTranslations.FirstOrDefault(p => p.Culture.StartsWith(Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName))?.Value;
                if(text == null) {
                    Object result;
                    if(!TryParseExpression(expression, out result)) {
                        return fallback;
                    }
                    text = result.ToString();
                }
            }
            return text;
        }

        /// <summary>
        /// Unlike Save, pending deletions are processed only for a stored workspace. For a new one
        /// they stay queued until a later save.
        /// </summary>
        public async override Task SaveAsync<TContext>(TContext context) {
            if(UniqueId == 0) {
                context.Entry(this).State = EntityState.Added;
                if(_columnElements != null && _columnElements.Any()) {
                    foreach(var column in ColumnElements) {
                        context.Entry(column).State = EntityState.Added;
                    }
                }
            }
            else {
                if(_deletedColumns != null && _deletedColumns.Any()) {
                    using(var innerContext = CreateDataContext<DesignDataContext>()) {
                        foreach(WorkspaceColumn entry in _deletedColumns) {
                            innerContext.Entry(entry).State = EntityState.Deleted;
                        }
                        await innerContext.SaveChangesAsync();
                    }
                    _deletedColumns.Clear();
                }
                if(IsModified) {
                    context.Entry(this).State = EntityState.Modified;
                    foreach(var column in ColumnElements) {
                        context.Entry(column).State = column.UniqueId == 0
                            ? EntityState.Added
                            : column.IsModified
                                ? EntityState.Modified
                                : EntityState.Unchanged;
                        column.IsModified = false;
                    }
                }
                else {
                    context.Entry(this).State = EntityState.Unchanged;
                }
            }
            Properties.Save();
            IsModified = false;
        }
    }
}
