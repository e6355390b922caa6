using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations.Schema;
using System.Threading.Tasks;
using Autofac;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Entity;
using braraVio.Desktop.Design.Contracts;
using braraVio.Desktop.Design.Data.Model;
using braraVio.Metadata.Entity;

namespace braraVio.Design.Data.Model
{
  /// <summary>
  /// A group of workspaces with its properties; the workspaces join it through
  /// <see cref="WorkspaceGroupMap"/>. Like the map, it is only read here: Save and SaveAsync throw.
  /// </summary>
  [Table("WorkspaceGroups")]
  public class WorkspaceGroup : TitledEntity, IWorkspaceGroup
  {
    private static readonly ILog _logger = typeof(WorkspaceGroup).Logger();
    private ICollection<WorkspaceGroupMap> _mappers;
    private ICollection<DataProperty> _propertyElements;

    public WorkspaceGroup() : this(Guid.NewGuid()) { }

    public WorkspaceGroup(Guid objectId) : base(objectId) { }

    [NotMapped]
    protected override ILog Logger => _logger;

    [NotMapped]
    protected override ILifetimeScope Scope => MetadataInstance.Scope;

    /// <summary>
    /// The workspaces of the group, each at its position.
    /// </summary>
    internal virtual ICollection<WorkspaceGroupMap> Mappers => _mappers ??= new HashSet<WorkspaceGroupMap>();

    internal virtual ICollection<DataProperty> PropertyElements => _propertyElements ??= new HashSet<DataProperty>();

    protected override TContext CreateDataContext<TContext>() => Scope.Resolve<TContext>();

    public override void Save<TContext>(TContext context) => throw new NotSupportedException();

    public override Task SaveAsync<TContext>(TContext context) => throw new NotSupportedException();
  }
}
