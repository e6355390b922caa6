/*
 * Holds a user mark: a named set of referenced object ids that belongs to one table, with each id
 * stored as a UserMarkEntry row. Changes go through AddEntry and RemoveEntry, which record on each
 * entry whether it must be inserted or deleted and keep removed rows in a side list. Save copies
 * those states into an Entity Framework context, while SaveAsync sends the mark and all of its ids
 * to a stored procedure in a single command. Clear deletes the entries on the server at once.
 * Every change to the live entry list sets IsModified, and that flag decides whether Save writes
 * the entries.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data;
using System.Data.Entity;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using TB.ComponentModel;
using Autofac;
using braraVio.Common.Collections;
using braraVio.Common.Contracts.Json;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Properties;
using braraVio.Metadata.Shared;
using log4net;
using Newtonsoft.Json;

namespace braraVio.Metadata.Entity
{
  /// <summary>Data entity to a user-mark.</summary>
  [Table("UserMarks")]
  public class UserMark : TitledEntity,
                          IUserMark
  {
    #region Static Fields

    /// <summary>
    /// One logger for all instances, returned by the Logger override.
    /// </summary>
    private static readonly ILog _logger = typeof(UserMark).Logger();

    #endregion

    #region Fields

    /// <summary>
    /// Entries that already existed in storage and were removed since the last save;
    /// SaveEntityCollection marks them Deleted, and AddEntry can take them back.
    /// </summary>
    private readonly ICollection<UserMarkEntry> _removedEntries = new List<UserMarkEntry>();
    /// <summary>
    /// Live list of entries; ReplaceEntitiesCollection swaps it out and moves the change handler to
    /// the new list.
    /// </summary>
    private ObservableCollectionWithRange<UserMarkEntry> _markedRecords;
    private Guid _tableObjectId;
    /// <summary>
    /// Owning table, loaded from the database on the first read of TableEntry while it is null.
    /// </summary>
    private TableDescriptor _tableEntry;

    #endregion

    #region Constructors and Destructors

    /// <summary>Gets a new instance of <see cref="UserMark"/> without referring to server</summary>
    public UserMark()
    {
      _markedRecords = new ObservableCollectionWithRange<UserMarkEntry>();
      // The handler is hooked here so that any add, remove or clear marks the entity modified.
      _markedRecords.CollectionChanged += MarkedRecordsOnCollectionChanged;
    }

    /// <summary>Gets a new instance of <see cref="UserMark"/> without referring to server</summary>
    /// <param name="objectId">Identifier for the new <see cref="UserMark"/></param>
    public UserMark(Guid objectId)
      : this()
    {
      ObjectId = objectId;
    }

    /// <summary>Gets a new instance of <see cref="UserMark"/> without referring to server</summary>
    /// <param name="objectId">Identifier for the new <see cref="UserMark"/></param>
    /// <param name="name">Name of the new <see cref="UserMark"/></param>
    public UserMark(Guid objectId, string name)
      : this(objectId)
    {
      Name = name;
    }

    /// <summary>Gets a new instance of <see cref="UserMark"/> without referring to server</summary>
    /// <param name="name">Name of the new <see cref="UserMark"/></param>
    /// <param name="tableObjectId">Object id of the owning table</param>
    public UserMark(string name, Guid tableObjectId)
      : this(Guid.NewGuid())
    {
      Name = name;
      // The setter is used so that SetPropertyValue sees the change; _tableEntry stays null, so
      // TableEntry loads the table on demand.
      TableObjectId = tableObjectId;
    }

    /// <summary>Destructor of <see cref="UserMark"/></summary>
    ~UserMark()
    {
      _markedRecords.CollectionChanged -= MarkedRecordsOnCollectionChanged;
      _markedRecords.Clear();
    }

    #endregion

    #region Event Handling

    private void MarkedRecordsOnCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
    {
      // Any action, including Reset, sets IsModified, which makes Save write the entry collection.
      IsModified = true;
    }

    #endregion

    #region Public Properties

    public ICollection<Guid> MarkedRecords
    {
      get
      {
        // Each read builds a new snapshot of ids; adding to or removing from it is forwarded
        // through ResultOnCollectionChanged, so MarkedRecords.Add(g) ends in AddEntry(g).
        var result = new ObservableCollectionWithRange<Guid>(_markedRecords.Select(s => s.ReferenceObjectId));
        result.CollectionChanged += ResultOnCollectionChanged;
        return result;
      }
      set
      {
        ReplaceEntitiesCollection(value);
      }
    }

    public ICollection<UserMarkEntry> Entries
    {
      // This returns the live list itself, so changes made here skip the Added and Deleted
      // bookkeeping in AddEntry and RemoveEntry, but they still set IsModified.
      get { return _markedRecords; }
      set { ReplaceEntitiesCollection(value); }
    }

    #endregion

    #region Protected Properties

    protected override ILog Logger => _logger;

    [NotMapped]
    protected override ILifetimeScope Scope => MetadataInstance.Scope;

    #endregion

    #region others

    public override string ToString()
    {
      return $"UserMark: {ObjectId}|{Name}|{TableObjectId}";
    }

    #endregion

    #region Methods

    /// <inheritdoc />
    protected override TContext CreateDataContext<TContext>()
    {
      // Resolves the context from the Autofac scope and passes the connection string as the typed
      // string parameter.
      return Scope.Resolve<TContext>(new TypedParameter(typeof(string), MetadataInstance.ConnectionString));
    }

    #endregion

    #region "ITableDescriptorRelated"
    [NotMapped]
    public ITableDescriptor Table
    {
      get { return TableEntry; }
      set { TableEntry = Guard.ArgumentIsOfType<TableDescriptor>(value); }
    }


    [ForeignKey("TableObjectId")]
    internal TableDescriptor TableEntry
    {
      get
      {
        // Only a found table is cached; when there is no match, every read queries again.
        if (_tableEntry != null) { return _tableEntry; }

        using (var context = CreateDataContext<DataContext>())
        {
          _tableEntry = context.TableDescriptors.FirstOrDefault(p => p.ObjectId == TableObjectId);
        }
        return _tableEntry;
      }
      set
      {
        _tableEntry = value;
        // Keeps the foreign key in step with the navigation; assigning null sets it to Guid.Empty.
        TableObjectId = value != null ? value.ObjectId : Guid.Empty;
      }
    }

    public Guid TableObjectId
    {
      get { return _tableObjectId; }
      set { SetPropertyValue(ref _tableObjectId, value, nameof(TableObjectId)); }
    }

    #endregion

    #region "IUserMark"

    /// <summary>
    /// Toggles a mark on: an entry already marked is kept as it is so it is never listed twice. An
    /// entry removed since the last save is revived as Unchanged instead of being re-added, so no
    /// delete and insert of the same row is sent. Returns the new count of marks.
    /// </summary>
    public int AddEntry(Guid objectId)
    {
      var entry = _markedRecords.FirstOrDefault(p => p.ReferenceObjectId == objectId);
      if (entry != null)
      {
        // The id is already marked, so nothing changes and the current count is returned.
        return _markedRecords.Count;
      }
      entry = _removedEntries.FirstOrDefault(p => p.ReferenceObjectId == objectId);
      if (entry != null)
      {
        // An entry that was deleted and then marked again goes back to Unchanged, so its row is
        // neither deleted nor inserted.
        entry.State = EntityState.Unchanged;
        _removedEntries.Remove(entry);
        _markedRecords.Add(entry);
      }
      else
      {
        // Marked Added so that SaveEntityCollection inserts it. Example: marks {a} with
        // AddEntry(b) gives 2, and calling AddEntry(a) again still gives 2.
        _markedRecords.Add(new UserMarkEntry(ObjectId, objectId) {State = EntityState.Added});
      }
      return _markedRecords.Count;
    }

    public void Clear()
    {
      // When there are no current entries, no database call is made and the list of removed
      // entries stays as it is.
      if (_markedRecords == null || !_markedRecords.Any()) { return; }

      using (var context = CreateSafeDataContext<DataContext>())
      {
        // The prior state is remembered so that a connection opened here is closed again, while a
        // connection the caller had open is left open.
        var currentConnectionState = context.Database.Connection.State;

        if (currentConnectionState != ConnectionState.Open)
        {
          context.Database.Connection.Open();
        }

        var sqlCommand = context.Database.Connection.CreateCommand();
        sqlCommand.CommandType = CommandType.StoredProcedure;
        sqlCommand.CommandText = "[org].[spDeleteUserMarkEntries]";
        sqlCommand.Parameters.Add(new SqlParameter("userMarkObjectId", ObjectId));
        sqlCommand.Parameters.Add(new SqlParameter("currentUser", CurrentUser.ObjectId));
        // Deletes all entries of this mark on the server right away, outside the context's change
        // tracking.
        sqlCommand.ExecuteNonQuery();

        if (currentConnectionState != ConnectionState.Open)
        {
          context.Database.Connection.Close();
        }
      }

      // Both local lists are emptied after the procedure so that they match the server.
      _removedEntries.Clear();
      _markedRecords.Clear();
    }


    public int RemoveEntry(Guid objectId)
    {
      var entry = _markedRecords.FirstOrDefault(p => p.ReferenceObjectId == objectId);
      // Unknown ids are ignored and the current count is returned.
      if (entry == null) { return _markedRecords.Count; }
      _markedRecords.Remove(entry);
      // An Added entry never reached the database, so dropping it is enough and no delete is
      // queued.
      if (entry.State == EntityState.Added) { return _markedRecords.Count; }
      // Entries that already exist are queued as Deleted. Example: {a(Unchanged), b(Added)} with
      // RemoveEntry(a) gives 1 and queues a.
      entry.State = EntityState.Deleted;
      _removedEntries.Add(entry);
      return _markedRecords.Count;
    }

    #endregion

    protected void RemoveMember(DataContext context)
    {
      // When the context does not track this mark yet, it is attached first so that Remove can
      // mark it deleted.
      if (context.UserMarks.Local.FirstOrDefault(p => p.ObjectId == ObjectId) == null)
      {
        var tableEntry = context.TableDescriptors.Local.FirstOrDefault(p => p.ObjectId == TableObjectId);
        // The owning table is attached as Unchanged so that it is not inserted with the graph; if
        // the context already tracks that table, its instance is used so that no second instance
        // with the same key is attached.
        if (tableEntry == null) { context.Entry(TableEntry).State = EntityState.Unchanged; }
        else { _tableEntry = tableEntry; }
        context.UserMarks.Attach(this);
      }
      context.UserMarks.Remove(this);
    }

    /// <inheritdoc />
    public override void Save<TContext>(TContext context)
    {
      // The permission check runs before any lookup or change.
      if (!CanUpdate) { throw new UnauthorizedAccessException(Resources.Error_PermissionCantUpdate); }

      // Reading TableEntry may query the database; a mark without an owning table cannot be saved.
      if (TableEntry == null) { throw new InvalidOperationException(Resources.Error_NoOwningTable); }
      var tableEntry = context.Set<TableDescriptor>().Local.FirstOrDefault(p => p.ObjectId == TableObjectId);
      // Same table handling as in RemoveMember: reuse the tracked instance or attach the loaded
      // one as Unchanged.
      if (tableEntry == null) { context.Entry(TableEntry).State = EntityState.Unchanged; }
      else { _tableEntry = tableEntry; }

      // Taken before base.Save runs, so the entries are written for a mark whose UniqueId is 0 or
      // that was modified, as it stood when Save was called.
      var save = UniqueId == 0 || IsModified;
      base.Save(context);

      if (save) { SaveEntityCollection(context); }
    }

    /// <inheritdoc />
    public async override Task SaveAsync<TContext>(TContext context)
    {
      var dbContext = Guard.ArgumentIsOfType<DataContext>(context);
      // The connection is opened and closed here only if it was not already open.
      var closeConnection = dbContext.Database.Connection.State != ConnectionState.Open;
      try
      {
        if (closeConnection)
        {
          await dbContext.Database.Connection.OpenAsync();
        }
        using (var sqlCommand = dbContext.Database.Connection.CreateCommand())
        {
          sqlCommand.CommandType = CommandType.StoredProcedure;
          sqlCommand.CommandText = "[org].[spInsertUserMarkWithEntries]";
          // The command joins the context's current transaction when one exists, otherwise it runs
          // with none.
          sqlCommand.Transaction = dbContext.Database.CurrentTransaction?.UnderlyingTransaction;

          sqlCommand.Parameters.Add(new SqlParameter("@currentUser", CurrentUser.ObjectId));
          sqlCommand.Parameters.Add(new SqlParameter("@userMarkObjectId", ObjectId));
          sqlCommand.Parameters.Add(new SqlParameter("@tableObjectId", TableObjectId));
          sqlCommand.Parameters.Add((new SqlParameter("@name", Name)));
          sqlCommand.Parameters.Add((new SqlParameter("@staticTitle", StaticTitle)));
          sqlCommand.Parameters.Add((new SqlParameter("@titleExpression", TitleExpression)));
          sqlCommand.Parameters.Add((new SqlParameter("@titleObjectId", TitleObjectId)));
          sqlCommand.Parameters.Add((new SqlParameter("@comment", Comment)));

          // When there are no entries, the @entries parameter is left out entirely.
          if (_markedRecords != null && _markedRecords.Any())
          {
            // The ids are joined with semicolons and written without braces; two ids give
            // "id1;id2" with no leading separator.
            var references =
              _markedRecords
                .Aggregate(new StringBuilder(),
                           (current, next) =>
                             current.Append(current.Length == 0 ? "" : ";")
                                    .Append(next.ReferenceObjectId.ToStringWithoutBraces()))
                .ToString();
            sqlCommand.Parameters.Add(new SqlParameter("@entries", references));
          }

          // An output parameter, read back into UniqueId after the command has run.
          sqlCommand.Parameters.Add(new SqlParameter("@uniqueId", SqlDbType.Int) {Direction = ParameterDirection.Output});

          await base.SaveAsync(dbContext, sqlCommand, SaveAssociatedAsync);
          UniqueId = sqlCommand.Parameters["@uniqueId"].Value.To<int>();
        }
      }
      finally
      {
        // Runs even when the save throws, so a connection opened here is always closed.
        if (closeConnection)
        {
          dbContext.Database.Connection.Close();
        }
      }
    }

    #region Private Methods

    private void ReplaceEntitiesCollection(ICollection<Guid> value)
    {
      // Each id becomes an entry of this mark with the default Unchanged state.
      ReplaceEntitiesCollection(value.Select(s => new UserMarkEntry(ObjectId, s)).ToList());
    }

    private void ReplaceEntitiesCollection(ICollection<UserMarkEntry> value)
    {
      if (_markedRecords != null)
      {
        // The handler is unhooked before clearing so that the old list no longer calls back into
        // this mark.
        _markedRecords.CollectionChanged -= MarkedRecordsOnCollectionChanged;
        _markedRecords.Clear();
      }

      // A new list is built from value; _removedEntries is left untouched.
      _markedRecords = new ObservableCollectionWithRange<UserMarkEntry>(value);

      _markedRecords.CollectionChanged += MarkedRecordsOnCollectionChanged;
      IsModified = true;
    }

    private void ResultOnCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
    {
      // Only Add, Remove and Reset are handled; Replace and Move on the snapshot have no effect.
      switch (e.Action)
      {
        case NotifyCollectionChangedAction.Add:
          foreach (var newItem in e.NewItems)
          {
            if (newItem is Guid) { AddEntry((Guid) newItem); }
          }
          break;
        case NotifyCollectionChangedAction.Remove:
          foreach (var oldItem in e.OldItems)
          {
            if (oldItem is Guid) { RemoveEntry((Guid) oldItem); }
          }
          break;
        case NotifyCollectionChangedAction.Reset:
          // A Reset from clearing the snapshot empties the live list directly, without queuing
          // deletes for existing rows.
          _markedRecords.Clear();
          break;
      }
    }

    private void SaveEntityCollection(DbContext context)
    {
      if (_removedEntries.Any()) // Remove removed entries from EF-Context
      {
        foreach (var removedEntry in _removedEntries)
        {
          // Queued removals are handed to the context as Deleted and then forgotten locally.
          context.Entry(removedEntry).State = EntityState.Deleted;
        }
        _removedEntries.Clear();
      }

      // Unchanged entries need no statement; Added and Deleted states are copied from State to the
      // context, which now holds them, so State goes back to Unchanged for the next save.
      foreach (var markedEntry in _markedRecords.Where(p => p.State != EntityState.Unchanged))
      {
        context.Entry(markedEntry).State = markedEntry.State;
        markedEntry.State = EntityState.Unchanged;
      }
    }

    #endregion
  }


  /// <summary>Data entity to a user-mark entry.</summary>
  [Table("UserMarkEntities")]
  public class UserMarkEntry
  {
    #region Public Properties

    /// <summary>The <see cref="Guid"/> referencing the owning user mark</summary>
    [Key]
    [Column(Order = 0)]
    public Guid UserMarkObjectId { get; set; }

    /// <summary>
    /// Together with UserMarkObjectId this forms the composite key, so one object id can appear
    /// only once per mark.
    /// </summary>
    [Key]
    [Column(Order = 1)]
    public Guid ReferenceObjectId { get; set; }

    /// <summary>
    /// Navigation to the owning mark, joined through UserMarkObjectId.
    /// </summary>
    [ForeignKey("UserMarkObjectId")]
    public virtual UserMark UserMark { get; set; }

    #endregion

    #region others

    public override string ToString()
    {
      return $"UserMarksEntry: {UserMarkObjectId} [{ReferenceObjectId}] {State}";
    }

    #endregion

    #region Constructors and Destructors

    /// <summary>Gets a new instance of <see cref="UserMarkEntry"/> without referring to server</summary>
    public UserMarkEntry()
    {
    }


    /// <summary>Gets a new instance of <see cref="UserMarkEntry"/> without referring to server</summary>
    /// <param name="userMark">The <see cref="Guid"/> referencing the user mark</param>
    /// <param name="referenceObjectId">The reference to object</param>
    public UserMarkEntry(Guid userMark, Guid referenceObjectId)
    {
      UserMarkObjectId = userMark;
      ReferenceObjectId = referenceObjectId;
    }


    #endregion

    /// <summary>
    /// Kept in memory only: it holds the pending change until SaveEntityCollection copies it into
    /// the context.
    /// </summary>
    [NotMapped]
    public EntityState State { get; set; } = EntityState.Unchanged;
  }
}
