using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data.Entity;
using System.Linq;
using System.Threading.Tasks;
using Autofac;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Collections;
using braraVio.Data.Common.ComponentModel;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Messages;
using braraVio.Metadata.Contracts;

namespace braraVio.Metadata.Entity {
  /// <summary>
  /// Manages entity collections for "sum table" expressions, which define how "sum table" values are calculated.
  /// </summary>
  public class SumExpressions : EntityCollectionBase<SumExpression, DataContext>, ISumExpressions {

    private static readonly ILog _logger = typeof(SumExpressions).Logger();
    private TableDescriptor _tableEntry;


    /// <summary>
    /// Gets the element with the specified <paramref name="objectId"/> within the collection.
    /// </summary>
    /// <param name="objectId"></param>
    /// <returns></returns>
    public ISumExpression this[Guid objectId] {
      get {
        if (!Contains(objectId)) {
          throw new EntityNotFoundException(objectId);
        }

        return CurrentElements.FirstOrDefault(p => p.ObjectId == objectId);
      }
    }



    public ISumExpression this[string name] {
      get {
        if (!Contains(name)) {
          throw new EntityNotFoundException(name);
        }

        return CurrentElements.FirstOrDefault(p => p.Name.Equals(name, StringComparison.OrdinalIgnoreCase));
      }
    }



    public override int Count {
      get {
        using (var context = CreateSafeDataContext<DataContext>()) {
          // Counts stored rows for this table, plus in-memory elements not yet saved (UniqueId 0),
          // minus pending deletions; e.g. 5 stored, 2 new and 1 deleted gives 6.
          return context.SumExpressions.Count(p => p.TableObjectId == TableObjectId) +
                 CurrentElements.Count(p => p.UniqueId == 0) - DeletedElements.Count;
        }
      }
    }



    /// <summary>
    /// Returns the <see cref="ILog"/> instance.
    /// </summary>
    protected override ILog Logger {
      get { return _logger; }
    }



    /// <summary>
    /// Returns the <see cref="ILifetimeScope"/> reference of the current <see cref="IMetadataContext"/>.
    /// </summary>
    protected override ILifetimeScope Scope {
      get { return MetadataInstance.Scope; }
    }



    /// <summary>
    /// Gets the <see cref="ITableDescriptor"/> this <see cref="ISumExpressions"/> instance belongs to.
    /// </summary>
    public ITableDescriptor Table {
      get { return TableEntry; }
      // Only the concrete TableDescriptor type is accepted, because TableEntry stores that type.
      private set { TableEntry = value.ArgumentIsOfType<TableDescriptor>(); }
    }



    [ForeignKey("TableObjectId")]
    public TableDescriptor TableEntry {
      get {
        // A loaded table is cached. A null result is not cached, so each access queries again
        // until the table is found.
        if (_tableEntry != null) {
          return _tableEntry;
        }

        using (var context = CreateDataContext<DataContext>()) {
          _tableEntry = context.TableDescriptors.FirstOrDefault(p => p.ObjectId == TableObjectId);
        }
        return _tableEntry;
      }
      set {
        _tableEntry = value;
        // Assigning null also resets TableObjectId to Guid.Empty, which keeps the id and the
        // cached table in step.
        TableObjectId = value != null ? value.ObjectId : Guid.Empty;
      }
    }



    public Guid TableObjectId { get; set; }



    public void Add(ISumExpression item) {
      var _item = item.ArgumentIsOfType<SumExpression>();

      if (IsReadOnly) {
        throw new InvalidOperationException(Resources.Error_CollectionCurrentlyReadOnly);
      }

      if (!CanUpdate) {
        throw new System.UnauthorizedAccessException(Resources.Error_PermissionCantUpdate);
      }

      // Duplicates are detected by ObjectId, and Contains may also look the id up in the database.
      if (Contains(_item)) {
        throw new DuplicateEntryException(_item.ObjectId);
      }

      CurrentElements.Add(_item);
    }



    public bool Contains(ISumExpression item) {
      return Contains(item.ArgumentNotNull(nameof(item)).ObjectId);
    }



    public override bool Contains(string name) {
      if (CurrentElements.Any(p => p.Name == name)) {
        return true;
      }

      using (var contex = CreateSafeDataContext<DataContext>()) {
        var instance = contex.SumExpressions.Where(p => p.TableObjectId == TableObjectId).FirstOrDefault(p => p.Name == name);
        if (instance == null) {
          return false;
        }

        // A row found in the database is cached in CurrentElements, so later indexer or Find calls
        // resolve it without another query.
        CurrentElements.Add(instance);
        return true;
      }
    }



    public void CopyTo(ISumExpression[] array, int arrayIndex) {
      array = array.ArgumentNotNull(nameof(array));
      arrayIndex = arrayIndex.ArgumentIsInRange(0, array.Length + Count);

      // Pending deletions are subtracted because the enumerator below skips them.
      if ((arrayIndex + Count) - DeletedElements.Count - 1 > array.Length) {
        throw new IndexOutOfRangeException();
      }

      // Add new elements
      using (var enumerator = GetEnumerator()) {
        while (enumerator.MoveNext()) {
          array[arrayIndex++] = enumerator.Current;
        }
      }
    }



    /// <summary>
    /// Creates a default instance of <see cref="ISumExpression"/> and adds it to the end of the <see cref="ISumExpressions"/> collection.
    /// </summary>
    /// <param name="name"></param>
    /// <returns></returns>
    public ISumExpression Create(string name) {
      if (IsReadOnly) {
        throw new InvalidOperationException(Resources.Error_CollectionCurrentlyReadOnly);
      }

      if (!CanUpdate) {
        throw new System.UnauthorizedAccessException(Resources.Error_PermissionCantUpdate);
      }

      // First, see if we find it in the current element list
      ISumExpression instance = CurrentElements.FirstOrDefault(p => p.Name == name);

      // If found, return instance
      if (instance != null) {
        return instance;
      }

      // The new expression is bound to this table's id and the given name through typed
      // constructor parameters.
      instance = Scope.Resolve<ISumExpression>(new TypedParameter(typeof(Guid), TableObjectId), new TypedParameter(typeof(string), name));

      // Set the metadata instance to the currently executing metadata contract instance
      instance.ArgumentIsOfType<SumExpression>().MetadataInstance = MetadataInstance;

      // Add created element
      CurrentElements.Add(instance.ArgumentIsOfType<SumExpression>());

      return instance;
    }





    /// <summary>
    /// Creates an instance of the requested data context type.
    /// This method calls the static create method of the data context implementation, passing the connection string to it.
    /// </summary>
    /// <typeparam name="TContext"></typeparam>
    /// <returns>Returns a instance of <typeparamref name="TContext"/>.</returns>
    protected override TContext CreateDataContext<TContext>() {
      return Scope.Resolve<TContext>(new TypedParameter(typeof(string), MetadataInstance.ConnectionString));
    }

    public ISumExpression Find(Guid objectId) {
      if (!Contains(objectId)) {
        return null;
      }
      return CurrentElements.FirstOrDefault(p => p.ObjectId == objectId);
    }

    /// <summary>
    /// Gets the enumerator.
    /// </summary>
    /// <returns></returns>
    public new IEnumerator<ISumExpression> GetEnumerator() {
      using (var context = CreateDataContext<DataContext>()) {
        // ToList loads the stored rows before the context is disposed, so the deferred Union and
        // Except can still run after this method returns. Union keeps stored rows first, so an
        // unsaved element with the same ObjectId as a stored row is dropped in favour of the
        // stored one.
        var list = context.SumExpressions.Where(p => p.TableObjectId == TableObjectId).ToList()
                                     .Select(p => CurrentElements.OfType<SumExpression>().FirstOrDefault(c => c.UniqueId != 0 && c.ObjectId == p.ObjectId) ?? p)
                                     .Union<SumExpression>(CurrentElements.OfType<SumExpression>().Where(p => p.UniqueId == 0), new ObjectIdEqualityComparer());
        // Pending deletions are matched by ObjectId rather than by reference, so a fresh copy of a
        // deleted entity is also hidden.
        var array = list.Except<SumExpression>(DeletedElements.OfType<SumExpression>(), new ObjectIdEqualityComparer());

        return array.GetEnumerator();
      }
    }



    /// <summary>
    /// Refreshes the current metadata collection element list.
    /// </summary>
    /// <param name="enforceRefresh">If true (default), the refresh action will override potentially already loaded data.</param>
    public override void Refresh(bool enforceRefresh = false) {
      if (!CanRead) {
        throw new System.UnauthorizedAccessException(Resources.Error_PermissionCantRead);
      }

      // A refresh started while the collection is read-only, including one made read-only by a
      // running refresh, throws instead of reloading.
      if (IsReadOnly) {
        throw new System.Data.ReadOnlyException();
      }

      try {
        // Marking the collection read-only makes Add and Create throw during the reload; the
        // finally block clears it again even if the query throws.
        SetReadOnly(true);
        CurrentElements.Clear();
        DeletedElements.Clear();

        using (var context = CreateSafeDataContext<DataContext>()) {
          CurrentElements.AddRange(context.SumExpressions.Where(p => p.TableObjectId == TableObjectId));
        }

      } finally {
        SetReadOnly(false);
      }
    }





    /// <summary>
    /// Removes the first occurrence of a specific object from the
    /// <see cref="T:System.Collections.Generic.ICollection`1"/>.
    /// </summary>
    /// <returns>
    /// true if <paramref name="item"/> was successfully removed from the
    /// <see cref="T:System.Collections.Generic.ICollection`1"/>; otherwise,
    /// false. This method also returns false if <paramref name="item"/>
    /// is not found in the original <see
    /// cref="T:System.Collections.Generic.ICollection`1"/>.
    /// </returns>
    /// <param name="item">The object to remove from the
    /// <see cref="T:System.Collections.Generic.ICollection`1"/>.</param>
    /// <exception cref="T:System.NotSupportedException">
    /// The <see cref="T:System.Collections.Generic.ICollection`1"/> is
    /// read-only.
    /// </exception>
    public bool Remove(ISumExpression item) {
      return Remove(item.ArgumentNotNull(nameof(item)).ObjectId);
    }





    /// <summary>
    /// Saves all made changes within this collection.
    /// </summary>
    public override async Task SaveAsync<TContext>(TContext context) {
      var _context = context.ArgumentIsOfType<DataContext>();
      // A connection and transaction are opened here only when the caller has not already opened
      // the connection; otherwise the caller owns both, and they are neither committed nor closed
      // here.
      bool _tempConnection = _context.Database.Connection.State != System.Data.ConnectionState.Open;

      try {
        if (_tempConnection) {
          await _context.Database.Connection.OpenAsync();
          _context.Database.BeginTransaction();
        }

        // Deletions run before updates, in the same transaction as the saves.
        foreach (var item in DeletedElements) {
          await item.RemoveAsync(_context);
        }

        foreach (SumExpression item in CurrentElements) {
          if (item.IsModified) {
            await item.SaveAsync(_context);
          }
        }

        // commit transaction if temporary connection has been opened
        if (_tempConnection) { _context.Database.CurrentTransaction?.Commit(); }
      } 
      catch (Exception ex) {
        _logger.Error(ex, "FAILED saving entity collection");
        // This rolls back whatever transaction is current on the context, including one the caller
        // started, before the exception is rethrown.
        _context.Database.CurrentTransaction?.Rollback();
        throw;
      }
      finally {
        // The connection is closed only if it was opened above, so a caller-owned connection stays
        // open.
        if (_tempConnection) { _context.Database.Connection.Close(); }
      }
    }





    /// <summary>
    /// Sets the hosting <see cref="IMetadataContext"/> instance for this instance.
    /// </summary>
    /// <param name="context"></param>
    public void SetMetadataInstance(IMetadataContext context) {
      MetadataInstance = context;
    }





    public SumExpressions(Guid tableObjectId) {
      TableObjectId = tableObjectId;
    }

    public SumExpressions(ITableDescriptor table) {
      Table = table.ArgumentNotNull(nameof(table));
    }
  }
}
