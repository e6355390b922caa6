/*
 * Links a workspace, stored as ParentObjectId, to a workspace group at a given position. The
 * public setters reject null and any type other than the concrete entity. Each element setter then
 * copies the element's ObjectId into the mapped key, whose setter raises a change notification
 * under the public property's name. Saving is not supported on either path.
 */
using System;
using System.ComponentModel.DataAnnotations.Schema;
using System.Threading.Tasks;
using Autofac;
using Autofac.Core;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Entity;
using braraVio.Desktop.Design.Contracts;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Entity;

namespace braraVio.Desktop.Design.Data.Model
{
  [Table("WorkspaceGroupMaps")]
  public class WorkspaceGroupMap : DataEntityWithCreationInfo
  {
    private static readonly ILog _logger = typeof(WorkspaceGroupMap).Logger();

    private braraVio.Design.Data.Model.WorkspaceGroup _groupElement;
    private Guid _groupObjectId;
    private Workspace _workspaceElement;
    private Guid _workspaceObjectId;
    private int _position;

    [NotMapped]
    public IWorkspaceGroup WorkspaceGroup
    {
      get => GroupElement;
      // Null is rejected before the type check, so GroupElement only receives a null from internal
      // callers.
      set => GroupElement = value.ArgumentNotNull(nameof(WorkspaceGroup)).ArgumentIsOfType<braraVio.Design.Data.Model.WorkspaceGroup>();
    }

    [ForeignKey("GroupObjectId")]
    internal braraVio.Design.Data.Model.WorkspaceGroup GroupElement
    {
      get => _groupElement;
      set
      {
        _groupElement = value;
        // An internal null assignment resets the key to Guid.Empty rather than leaving the old id.
        GroupObjectId = value != null ? value.ObjectId : Guid.Empty;
      }
    }

    [Column("GroupObjectId")]
    internal Guid GroupObjectId
    {
      get => _groupObjectId;
      set => SetPropertyValue(ref _groupObjectId, value, nameof(WorkspaceGroup));
    }

    [NotMapped]
    public string Name
    {
      // Accessing Name in either direction throws; the entity has no name of its own.
      get => throw new NotSupportedException();
      set => throw new NotSupportedException();
    }

    [NotMapped]
    protected override ILog Logger => _logger;

    public int Position
    {
      get => _position;
      set => SetPropertyValue(ref _position, value);
    }

    [NotMapped]
    protected override ILifetimeScope Scope => MetadataInstance.Scope;

    [NotMapped]
    public IWorkspace Workspace
    {
      get => WorkspaceElement;
      set => WorkspaceElement = value.ArgumentNotNull(nameof(Workspace)).ArgumentIsOfType<Workspace>();
    }

    [ForeignKey("WorkspaceObjectId")]
    internal Workspace WorkspaceElement
    {
      get => _workspaceElement;
      set
      {
        _workspaceElement = value;
        // ObjectId is read without a null check; the public Workspace setter guarantees a non-null
        // value.
        WorkspaceObjectId = value.ObjectId;
      }
    }

    [Column("ParentObjectId")]
    public Guid WorkspaceObjectId
    {
      get => _workspaceObjectId;
      // Notifies under Workspace, so bindings on the interface property refresh when the key
      // changes.
      set => SetPropertyValue(ref _workspaceObjectId, value, nameof(Workspace));
    }

    protected override TContext CreateDataContext<TContext>() => Scope.Resolve<TContext>();

    public override void Save<TContext>(TContext context) => throw new System.NotSupportedException();

    public override Task SaveAsync<TContext>(TContext context) => throw new System.NotSupportedException();

    public WorkspaceGroupMap() { }

    /// <summary>
    /// Writes the backing field directly, so no change notification is raised and GroupElement
    /// stays null.
    /// </summary>
    public WorkspaceGroupMap(Guid groupObjectId) => _groupObjectId = groupObjectId;
  }
}
