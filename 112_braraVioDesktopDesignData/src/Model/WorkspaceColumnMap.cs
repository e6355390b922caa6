/*
 * Links a workspace, stored as ParentObjectId, to one of its columns at a given position. The
 * entity is read-only: both save methods throw NotSupportedException. Its data context is resolved
 * from the metadata scope without extra parameters.
 */
using System;
using System.ComponentModel.DataAnnotations.Schema;
using System.Threading.Tasks;
using Autofac;
using Autofac.Core;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Entity;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Entity;

namespace braraVio.Desktop.Design.Data.Model
{
  public class WorkspaceColumnMap : DataEntityWithModificationInfo
  {
    private static readonly ILog _logger = typeof(WorkspaceColumnMap).Logger();

    [ForeignKey("ColumnObjectId")]
    public WorkspaceColumn Column { get; set; }

    [Column("ColumnObjectId")]
    public Guid ColumnObjectId { get; set; }

    protected override ILog Logger => _logger;

    [Column("Position")]
    public int Position { get; set; }

    [NotMapped]
    protected override ILifetimeScope Scope => MetadataInstance.Scope;

    /// <summary>
    /// The navigation uses the ParentObjectId column, which also backs WorkspaceObjectId.
    /// </summary>
    [ForeignKey("ParentObjectId")]
    public Workspace Workspace { get; set; }

    [Column("ParentObjectId")]
    public Guid WorkspaceObjectId { get; set; }

    protected override TContext CreateDataContext<TContext>() => Scope.Resolve<TContext>();

    /// <summary>
    /// Rows are read through this type but never written by it.
    /// </summary>
    public override void Save<TContext>(TContext context) => throw new System.NotSupportedException();

    public override Task SaveAsync<TContext>(TContext context) => throw new System.NotSupportedException();

    public WorkspaceColumnMap() { }
  }
}
