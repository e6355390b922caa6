/*
 * Maps a workspace column to an optional layout frame, with a position and a height. The
 * interface-typed properties forward to concrete element properties, whose setters copy the
 * element's ObjectId into the mapped foreign-key column. Saving goes only through SaveAsync, which
 * runs the insert stored procedure. If SaveAsync finds the connection closed, it opens it,
 * commits, rolls back on failure, and closes it afterwards.
 */
using System;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data;
using System.Data.SqlClient;
using System.Threading.Tasks;
using Autofac;
using Autofac.Core;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Common.ComponentModel;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts;
using braraVio.Desktop.Design.Contracts;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Entity;

namespace braraVio.Desktop.Design.Data.Model
{
  [Table("WorkspaceColumnFrameMaps")]
  public class WorkspaceColumnFrameMap : EntityWithProperties, IPositionAware
  {
    private static readonly ILog _logger = typeof(WorkspaceColumnFrameMap).Logger();

    /// <summary>
    /// Backing fields are written through SetPropertyValue, so each change raises a notification
    /// for the public property it feeds.
    /// </summary>
    private Guid _columnObjectId;
    private WorkspaceColumn _columnElement;
    private Guid? _frameObjectId;
    private LayoutFrame _frameElement;
    private double? _heightValue;

    [NotMapped]
    public IWorkspaceColumn Column
    {
      get => ColumnElement;
      // A null frame or column is passed straight through; any other value must be the concrete
      // WorkspaceColumn type.
      set => ColumnElement = value == null ? null : value.ArgumentIsOfType<WorkspaceColumn>();
    }

    [ForeignKey(nameof(ColumnObjectId))]
    public WorkspaceColumn ColumnElement
    {
      get => _columnElement;
      set
      {
        _columnElement = value;
        // The element is stored before ObjectId is copied into the foreign key, which keeps both
        // in step.
        ColumnObjectId = value.ArgumentNotNull(nameof(ColumnElement)).ObjectId;
      }
    }

    [Column(nameof(ColumnObjectId))]
    internal Guid ColumnObjectId
    {
      get => _columnObjectId;
      set
      {
        SetPropertyValue(ref _columnObjectId, value);
        // Listeners bound to Column see a change whenever the key changes, even when it is set
        // directly by the mapper.
        OnPropertyChanged(nameof(Column));
      }
    }

    [NotMapped]
    public ILayoutFrame Frame
    {
      get => FrameElement;
      set => FrameElement = value == null ? null : value.ArgumentIsOfType<LayoutFrame>();
    }

    [ForeignKey(nameof(FrameObjectId))]
    public LayoutFrame FrameElement
    {
      get => _frameElement;
      set
      {
        _frameElement = value;
        // Clearing the frame clears the foreign key to null, so the row can exist without a frame.
        FrameObjectId = value == null ? new Guid?() : value.ObjectId;
      }
    }

    [Column(nameof(FrameObjectId))]
    public Guid? FrameObjectId
    {
      get => _frameObjectId;
      // Notifies under the name Frame, since that is the property consumers bind to.
      set => SetPropertyValue(ref _frameObjectId, value, nameof(Frame));
    }

    [NotMapped]
    public double Height
    {
      // A missing stored height reads as 0.
      get => HeightValue.GetValueOrDefault();
      set => HeightValue = value;
    }

    [Column(nameof(Height))]
    protected double? HeightValue
    {
      get => _heightValue;
      set => SetPropertyValue(ref _heightValue, value, nameof(Height));
    }

    [NotMapped]
    protected override ILog Logger => _logger;

    [NotMapped]
    public string Name
    {
      // This entity has no name of its own; both accessors reject any use.
      get => throw new NotSupportedException();
      set => throw new NotSupportedException();
    }

    [Column("Position")]
    public int Position { get; set; }

    /// <summary>
    /// Resolves the context from the metadata scope, passing the metadata context's connection
    /// string as its string constructor argument.
    /// </summary>
    protected override TContext CreateDataContext<TContext>() =>
      Scope.Resolve<TContext>(
        new TypedParameter(
          typeof(string),
          (ComponentFactory.GetService<IMetadataContext>() as IContextReference)
          .ConnectionString
          )
        );

    internal WorkspaceColumnFrameMap() { }

    public WorkspaceColumnFrameMap(Guid objectId) => ObjectId = objectId;

    [NotMapped]
    protected override ILifetimeScope Scope => MetadataInstance.Scope;

    /// <summary>
    /// Only the asynchronous stored-procedure path is supported.
    /// </summary>
    public override void Save<TContext>(TContext context) => throw new System.NotSupportedException();

    public override async Task SaveAsync<TContext>(TContext context)
    {
      // If the caller already opened the connection, the caller owns commit, rollback and closing;
      // otherwise this method does.
      bool mustCommit = context.Database.Connection.State != ConnectionState.Open;
      try
      {
        using (var command = context.Database.Connection.CreateCommand())
        {
          command.CommandText = "[org].[spInsertWorkspaceFrame]";
          command.CommandType = CommandType.StoredProcedure;
          // A missing frame is sent as DBNull.Value rather than null, so the procedure receives
          // SQL NULL; @uniqueId is declared as an int output parameter.
          command.Parameters.AddRange(
            new[]
            {
              new SqlParameter("@currentUser", CurrentUser.ObjectId),
              new SqlParameter("@objectId", ObjectId),
              new SqlParameter("@columnObjectId", ColumnObjectId),
              new SqlParameter("@frameObjectId", (object)FrameObjectId ?? DBNull.Value),
              new SqlParameter("@position", Position),
              new SqlParameter("@height", Height),
              new SqlParameter("@uniqueId", SqlDbType.Int) { Direction = ParameterDirection.Output }
            }
            );

          if (mustCommit)
            await context.Database.Connection.OpenAsync();

          // Enlists the command in any transaction already on the context; with none, it runs
          // without one.
          command.Transaction = context.Database.CurrentTransaction?.UnderlyingTransaction;
          await base.SaveAsync(context, command, SaveAssociatedAsync, false);

          if (mustCommit)
            context.Database.CurrentTransaction?.Commit();
        }
      }
      catch (Exception ex)
      {
        // The error is logged and rethrown, after a rollback only when this method owns the
        // connection.
        _logger.Error(ex, "FAILED saving a WorkspaceColumnFrameMap");
        if (mustCommit)
          context.Database.CurrentTransaction?.Rollback();
        throw;
      }
      finally
      {
        // Closing and disposing happen only for a connection this method opened, so a caller's
        // open connection stays usable.
        if (mustCommit)
        {
          context.Database.Connection.Close();
          context.Database.CurrentTransaction?.Dispose();
        }
      }
    }
  }
}
