/*
 * Copies the CRM client's workspace groups into the design database within one transaction.
 * ExecuteAsync walks the groups, reports start, progress and end through the base class, and hands
 * each group to ExportWorkspaceGroupAsync, which deletes any stored copy and links the new one to
 * the workspaces already stored.
 */
#region Using directives

using System;
using System.Collections.Generic;
using System.Data.Entity;
using System.Linq;
using System.Threading.Tasks;

using log4net;

using braraVio.Common.Diagnostics;
using braraVio.Common.Interop;
using braraVio.Core.Interop.Extensions;
using braraVio.Core.MetadataExport.Controller;
using braraVio.Desktop.Design.Contracts;
using braraVio.Desktop.Design.Data;
using braraVio.Desktop.Design.Data.Model;
using braraVio.Interop.Data;

using Workspace = braraVio.Interop.Data.Workspace;
using WorkspaceGroup = braraVio.Interop.Data.WorkspaceGroup;

#endregion

namespace braraVio.Core.DesigndataExport.Controller
{
  /// <summary>
  /// Exports the CRM client's workspace groups into the design database, after the workspaces
  /// (WorkspaceExporter): each group with its name and title, and its workspaces at their positions.
  /// A group exported again replaces the one of an earlier run.
  /// </summary>
  public class WorkspaceGroupExporter : ExporterBase2
  {
    private static readonly ILog _logger = LoggerExtensions.Logger(typeof(WorkspaceGroupExporter));

    public Application SourceApplication { get; }

    public WorkspaceGroupExporter(string targetConnectionString, Application application)
      : base(targetConnectionString, application.Database)
    {
      SourceApplication = application;
    }

    public async Task<bool> ExecuteAsync()
    {
      int totalEntries;
      int count = 0;
      // The total is read once and serves as the denominator of every progress report.
      OnNotifyEntityExecuting(typeof(IWorkspaceGroup), null, totalEntries = SourceApplication.WorkspaceGroups.Count);

      try
      {
        using (var context = new DesignDataContext(ConnectionString))
        using (DbContextTransaction transaction = context.Database.BeginTransaction())
        {
          foreach (var ksGroup in SourceApplication.WorkspaceGroups.Cast<WorkspaceGroup>())
          {
            await ExportWorkspaceGroupAsync(ksGroup, context);
            OnNotifyProgress(++count, totalEntries);
            // The COM group is released only after its export and progress report.
            ksGroup.ReleaseIfComObject();
          }

          // Without Commit, disposing the transaction rolls back every group saved in this run.
          transaction.Commit();
        }

        OnNotifyEntityExecuted(typeof(IWorkspaceGroup), null, count);
        return true;
      }
      catch (Exception e)
      {
        _logger.Error(e);
        throw;
      }
    }

    private static async Task ExportWorkspaceGroupAsync(WorkspaceGroup ksGroup, DesignDataContext context)
    {
      Guid groupObjectId = ksGroup.ObjectId();

      var existingGroup = await context.WorkspaceGroups.FindAsync(groupObjectId);
      if (existingGroup != null)
      {
        // The maps are deleted by raw SQL so that no rows still point at the group being removed.
        // Saving the removal before the new group is added keeps the context from tracking two
        // entities with one key.
        await context.Database.ExecuteSqlCommandAsync("DELETE FROM [org].[WorkspaceGroupMaps] WHERE [GroupObjectId] = @p0", groupObjectId);
        context.WorkspaceGroups.Remove(existingGroup);
        await context.SaveChangesAsync();
      }

      var ngGroup = new braraVio.Design.Data.Model.WorkspaceGroup(groupObjectId)
      {
        Name = ksGroup.Name,
        Title = ksGroup.Title
      };
      context.WorkspaceGroups.Add(ngGroup);

      // Only the workspaces that the design database holds (exported before) join the group.
      int position = 0;
      foreach (var ksWorkspace in ksGroup.Workspaces.Cast<Workspace>())
      {
        var workspace = await context.Workspaces.FindAsync(ksWorkspace.ObjectId());
        if (workspace != null)
        {
          // Position counts only the workspaces found: for workspaces A, a missing B and C, A gets
          // 0 and C gets 1.
          context.WorkspaceGroupMaps.Add(new WorkspaceGroupMap { WorkspaceGroup = ngGroup, Workspace = workspace, Position = position++ });
        }
      }

      // One save per group writes the group and its maps; they last only if the outer transaction
      // commits.
      await context.SaveChangesAsync();
    }
  }
}
