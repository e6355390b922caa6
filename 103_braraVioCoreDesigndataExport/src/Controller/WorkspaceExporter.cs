/*
 * Copies the workspaces of a source application into a design-data database through a
 * DesignDataContext. ExecuteAsync opens the context's connection, records the ids of workspaces
 * already stored, exports each source workspace through ExportWorkspaceAsync in its own
 * transaction, and then deletes the stored workspaces whose ids no export returned. Each workspace
 * export first clears a stored workspace with the same id through a stored procedure, converts the
 * workspace, attaches a symbol image read back from a temporary bitmap, and saves it. It then
 * walks columns and frames recursively: group and tab group frames become frame maps, only tab
 * groups carry nested columns, and table layout frames reference a layout by id. Progress and
 * sub-progress counts are reported through the base class, and COM-backed source objects are
 * released after use.
 */
#region Using directives

using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.Entity;
using System.Data.Entity.Infrastructure;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Threading.Tasks;

using Autofac;

using log4net;

using braraVio.Common;
using braraVio.Common.ComponentModel;
using braraVio.Common.Contracts.ComponentModel;
using braraVio.Common.Contracts.Messaging;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Common.Interop;
using braraVio.Core.DesigndataExport.Extensions;
using braraVio.Core.Interop.Extensions;
using braraVio.Core.MetadataExport.Controller;
using braraVio.Core.Resources.Properties;
using braraVio.Data.Common.Entity;
using braraVio.Desktop.Design.Contracts;
using braraVio.Desktop.Design.Data;
using braraVio.Desktop.Design.Data.Model;
using braraVio.Interop.Data;
using braraVio.Interop.DbServer;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Entity;

using Model = braraVio.Desktop.Design.Data.Model;
using Workspace = braraVio.Interop.Data.Workspace;
using WorkspaceColumn = braraVio.Interop.Data.WorkspaceColumn;
using Property = braraVio.Interop.DbServer.Property;

#endregion

namespace braraVio.Core.DesigndataExport.Controller
{
  /// <summary>
  /// Exports the workspaces of SourceApplication to the database named by the target connection
  /// string, with the application's Database handed to the base class.
  /// </summary>
  public class WorkspaceExporter : ExporterBase2
  {
    private static readonly ILog _logger = LoggerExtensions.Logger(typeof(WorkspaceExporter));

    public Application SourceApplication { get; }

    /// <summary>
    /// application must not be null, because application.Database is read for the base constructor
    /// before the body runs.
    /// </summary>
    public WorkspaceExporter(string targetConnectionString, Application application)
      : base(targetConnectionString, application.Database)
    {
      SourceApplication = application;
    }

    /// <summary>
    /// Returns true on success; every failure is rethrown, so false is never returned. The inner
    /// handler logs every exception, and the outer handler logs it a second time unless it is a
    /// DbUpdateException.
    /// </summary>
    public async Task<bool> ExecuteAsync()
    {
      int totalEntries;
      int count = 0;
      // totalEntries is assigned inline to the source workspace count, and the same value later
      // bounds the progress notifications.
      OnNotifyEntityExecuting(typeof(IWorkspace), null, totalEntries = SourceApplication.Workspaces.Count);

      try
      {
        Object obj;
        using (var context = new DesignDataContext(ConnectionString))
        {
          // With these switched off, saving through this context does not run automatic change
          // detection or entity validation.
          context.Configuration.AutoDetectChangesEnabled = false;
          context.Configuration.ValidateOnSaveEnabled = false;

          try
          {
            // Opening the connection here keeps it open for the whole run, so the helper methods
            // see it as Open and leave it open instead of closing it after their commands.
            await context.Database.Connection.OpenAsync();

            // get a list of existing workspaces to remove them at the end -> as we just want to override the import content, but keep states from the user
            var existingWorkspaceIdList = context.Workspaces.Select(s => s.ObjectId).ToList();

            foreach (var layoutWorkspace in SourceApplication.Workspaces.Cast<Workspace>())
            {
              var insertedId = await ExportWorkspaceAsync(layoutWorkspace, context);
              // List.Remove drops only the first matching id and does nothing when the returned id
              // was not stored before, so only ids never returned by an export remain for
              // deletion.
              existingWorkspaceIdList.Remove(insertedId);
              OnNotifyProgress(++count, totalEntries);
              obj = layoutWorkspace;
              // The loop variable is assigned to an Object so the release extension can free the
              // COM wrapper of each workspace once it has been exported.
              obj.ReleaseIfComObject();
            }

            if (existingWorkspaceIdList.Any())
            {
              // any reminding existing workspace id's are not part of the import -> remove them
              context.Database.BeginTransaction();
              await DeleteExistingWorkspacesAsync(existingWorkspaceIdList, context);
              context.Database.CurrentTransaction?.Commit();
            }
          }
          catch (Exception e)
          {
            _logger.Error(e);
            // Rolls back any transaction that is still current before the exception is rethrown.
            context.Database.CurrentTransaction?.Rollback();
            throw;
          }
          finally
          {
            // The connection is closed before the current transaction is disposed, in both the
            // success and the failure path.
            context.Database.Connection.Close();
            context.Database.CurrentTransaction?.Dispose();
          }
        }
        OnNotifyEntityExecuted(typeof(IWorkspace), null, count);

        return true;
      }
      catch (DbUpdateException)
      {
        throw;
      }
      catch (Exception e)
      {
        _logger.Error(e);
        throw;
      }
    }

    /// <summary>
    /// Runs the stored procedure [org].[spClearWorkspace] with the context's current user id and
    /// the workspace id. It opens the connection only if it was not already open and closes only a
    /// connection it opened itself.
    /// </summary>
    private static async Task ClearExistingWorkspaceAsync(Guid workspaceObjectId, DesignDataContext context)
    {
      bool mustCloseConnection = context.Database.Connection.State != ConnectionState.Open;
      try
      {
        using (var command = context.Database.Connection.CreateCommand())
        {
          command.CommandText = "[org].[spClearWorkspace]";
          command.CommandType = CommandType.StoredProcedure;
          command.Parameters.Add(new SqlParameter("@currentUser", context.CurrentUser.ObjectId));
          command.Parameters.Add(new SqlParameter("@workspaceObjectId", workspaceObjectId));
          if (mustCloseConnection)
          {
            await context.Database.Connection.OpenAsync();
          }
          // SqlClient rejects a command on a connection that has a pending local transaction
          // unless the command is given that transaction, so the command joins the caller's
          // transaction when there is one.
          command.Transaction = context.Database.CurrentTransaction?.UnderlyingTransaction;
          await command.ExecuteNonQueryAsync();
        }
      }
      catch (Exception)
      {
        // A failed clear rolls back the caller's workspace transaction before rethrowing, so no
        // half-cleared workspace is committed.
        context.Database.CurrentTransaction?.Rollback();
        throw;
      }
      finally
      {
        if (mustCloseConnection)
        {
          context.Database.Connection.Close();
        }
      }
    }

    /// <summary>
    /// Reuses one parameterised DELETE command for every id and only changes the parameter value
    /// between executions; with an empty list no statement runs.
    /// </summary>
    private static async Task DeleteExistingWorkspacesAsync(List<Guid> existingWorkspaces, DesignDataContext context)
    {
      bool mustCloseConnection = false;
      try
      {
        var command = context.Database.Connection.CreateCommand();
        command.CommandText = "DELETE FROM [org].[LayoutWorkspaces] WHERE [ObjectId] = @p1";
        command.CommandType = CommandType.Text;
        // The parameter is created without a type, so its type is inferred from the Guid assigned
        // inside the loop.
        command.Parameters.Add(new SqlParameter() {ParameterName = "@p1"});

        if (context.Database.Connection.State != ConnectionState.Open)
        {
          mustCloseConnection = true;
          await context.Database.Connection.OpenAsync();
        }
        command.Transaction = context.Database.CurrentTransaction?.UnderlyingTransaction;

        foreach (var existingWorkspace in existingWorkspaces)
        {
          command.Parameters[0].Value = existingWorkspace;
          await command.ExecuteNonQueryAsync();
        }
      }
      finally
      {
        if (mustCloseConnection)
        {
          context.Database.Connection.Close();
        }
      }
    }

    /// <summary>
    /// Exports one workspace and its column tree inside its own transaction and returns the new
    /// workspace's ObjectId, which ExecuteAsync uses to keep that workspace out of the deletion
    /// list. An exception leaves the using block without Commit, so the transaction is disposed
    /// uncommitted.
    /// </summary>
    public async Task<Guid> ExportWorkspaceAsync(Workspace ksWorkspace, DesignDataContext context)
    {
      string displayString = ksWorkspace.Title;
      int total = ksWorkspace.Columns.Count;
      int count = 0;

      OnSubProgressControl(ProgressControlAction.Reset, displayString);

      // The id of the source workspace; it is used to look up a stored copy that must be cleared
      // first.
      Guid existingWorkspaceObjectId = ksWorkspace.ObjectId();

      using (DbContextTransaction transaction = context.Database.BeginTransaction())
      {
        // delete existing workspace to ensure no data residues are left
        if (await context.Workspaces.FindAsync(existingWorkspaceObjectId) != null)
        {
          await ClearExistingWorkspaceAsync(existingWorkspaceObjectId, context);
        }

        // Converts the source workspace with the base class's Scope; a result of any type other
        // than Model.Workspace throws InvalidCastException.
        Model.Workspace ngWorkspace = (Model.Workspace)((DataEntity)ksWorkspace.FromKeyStorage(Scope));

        // parse icon/symbol stuff
        // here we need the new object id -> so we have o post the icon later
        if (ksWorkspace.HasIcon)
        {
          // ExportSymbolAsync returns null when the icon cannot be saved, so Symbol can be null
          // and the export still goes on.
          ngWorkspace.Symbol = await ExportSymbolAsync(ksWorkspace, ngWorkspace.ObjectId);
        }

        // Only title expressions that start with "translation" in any letter case, such as
        // "Translation.Title", are passed to ParseLegacyIdentifier.
        if (!string.IsNullOrEmpty(ngWorkspace.TitleExpression) && ngWorkspace.TitleExpression.StartsWith("translation", StringComparison.OrdinalIgnoreCase))
        {
          ParseLegacyIdentifier(ngWorkspace.TitleExpression);
        }

        if (ksWorkspace.Properties != null && ksWorkspace.Properties.Count > 0)
        {
          ParseProperties(ngWorkspace, ksWorkspace.Properties);
        }

        // The workspace is saved before its columns, because each column takes the workspace's
        // ObjectId as its parent.
        await ngWorkspace.SaveAsync(context);

        foreach (var layoutColumn in ksWorkspace.Columns)
        {
          // Entries that are not WorkspaceColumn are skipped without being counted or released, so
          // count can finish below total.
          if (layoutColumn is WorkspaceColumn ksColumn)
          {
            await ExportWorkspaceColumnAsync(ngWorkspace.ObjectId, ksColumn, context);
            OnNotifySubProgress(++count, total);
            layoutColumn.ReleaseIfComObject();
          }
        }

        transaction?.Commit();
        OnSubProgressControl(ProgressControlAction.Hide);

        return ngWorkspace.ObjectId;
      }
    }

    /// <summary>
    /// Writes the workspace icon to a temporary file named after the source workspace id with a
    /// ".bmp" extension, then reads it back into a Symbol. Any failure is logged, a warning naming
    /// the workspace is published, and null is returned. The finally block deletes the temporary
    /// file on every path.
    /// </summary>
    private async Task<Symbol> ExportSymbolAsync(Workspace ksWorkspace, Guid parentObjectId)
    {
      string fileName = $"Symbol.{ksWorkspace.ObjectId().ToStringWithoutBraces()}";
      string filePath = Path.Combine(Path.GetTempPath(), ksWorkspace.ObjectId().ToStringWithoutBraces()) + ".bmp";
      try
      {
        ksWorkspace.SaveIcon(filePath);
        return await ParseSymbolFromFileAsync(fileName, filePath, parentObjectId);
      }
      catch (Exception e)
      {
        _logger.Error(e, $"FAILED saving an image for workspace '{parentObjectId}'");
        var messageDispatcher = ComponentFactory.CurrentScope.Resolve<IMessageDispatcher>();
        await messageDispatcher.PublishAsync(string.Format(braraVio.Core.Resources.Properties.Resources.Warning_FailedSavingSymbol1, ksWorkspace.Name), MessagePrecedence.Warning);
        return null;
      }
      finally
      {
        if (File.Exists(filePath))
        {
          File.Delete(filePath);
        }
      }
    }

    /// <summary>
    /// Reads the whole file into one buffer sized from the stream length and wraps it in an
    /// OrgImage of type Symbol. The image's Extension comes from the path, which is ".bmp" when
    /// called from ExportSymbolAsync.
    /// </summary>
    private async Task<Symbol> ParseSymbolFromFileAsync(String filename, String filepath, Guid parentObjectId)
    {
      // read the source image 
      byte[] buffer;
      using (var stream = new System.IO.FileStream(filepath, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read))
      {
        var length = (int)stream.Length;
        buffer = new byte[length];
        await stream.ReadAsync(buffer, 0, length);
      }

      var image = new OrgImage(parentObjectId)
      {
        Name = filename,
        Extension = Path.GetExtension(filepath),
        ImageData = buffer,
        ImageType = ImageType.Symbol
      };

      // Both the symbol and its image are created with the workspace's ObjectId, and the symbol's
      // name comes from Model.Workspace.CreateSymbolName.
      return new Symbol(parentObjectId)
      {
        Name = Model.Workspace.CreateSymbolName(parentObjectId),
        Image = image
      };
    }

    /// <summary>
    /// Saves one column under parentObjectId and then exports its frames. At the top level the
    /// parent is a workspace id; when called from ExportWorkspaceFrameWithColumns it is a frame map
    /// id, which makes the two methods recurse through nested layouts.
    /// </summary>
    private async Task ExportWorkspaceColumnAsync(Guid parentObjectId, WorkspaceColumn layoutColumn, DesignDataContext context)
    {
      try
      {
        Model.WorkspaceColumn ngColumn = (Model.WorkspaceColumn)
          ((DataEntity)layoutColumn.FromKeyStorage(Scope));
        ngColumn.ParentObjectId = parentObjectId;
        
        if (layoutColumn.Properties != null && layoutColumn.Properties.Count > 0)
        {
          ParseProperties(ngColumn, layoutColumn.Properties.Cast<Property>());
        }

        // The column is saved before its frames, because each frame map references it through its
        // Column property.
        await ngColumn.SaveAsync(context);

        foreach (var ksObject in layoutColumn.Frames)
        {
          if (ksObject is WorkspaceFrame ksFrame)
          {
            // Frame types other than the three listed are not exported, but their COM objects are
            // still released.
            switch (ksFrame.Type)
            {
              case OrgDataWorkspaceFrameTypesEnum.orgDataWorkspaceFrameGroup:
                // Group and tab group frames share one handler, which stops after saving a group
                // frame and descends into nested columns only for a tab group.
                await ExportWorkspaceFrameWithColumns(ngColumn, ksFrame, context);
                break;
              case OrgDataWorkspaceFrameTypesEnum.orgDataWorkspaceFrameTabGroup:
                await ExportWorkspaceFrameWithColumns(ngColumn, ksFrame, context);
                break;
              case OrgDataWorkspaceFrameTypesEnum.orgDataWorkspaceFrameTableLayout:
                await ExportWorkspaceFrameWithTableLayoutAsync(ngColumn, ksFrame, context);
                break;
            }
            ksObject.ReleaseIfComObject();
          }
        }
      }
      catch (Exception)
      {
        // Rolls back the workspace transaction before rethrowing, so a failure anywhere in the
        // column tree discards the whole workspace.
        context.Database.CurrentTransaction?.Rollback();
        throw;
      }
    }

    /// <summary>
    /// Builds a frame map keyed by the source frame id, with the source ItemIndex as its Position,
    /// and saves it after its properties are parsed. For tab groups the nested columns are exported
    /// in ascending ItemIndex order with the frame map's id as their parent.
    /// </summary>
    private async Task ExportWorkspaceFrameWithColumns(IWorkspaceColumn column, WorkspaceFrame ksFrame, DesignDataContext context)
    {
      using (WorkspaceColumnFrameMap ngFrame = new WorkspaceColumnFrameMap(ksFrame.ObjectId()))
      {
        ngFrame.Column = column;
        ngFrame.Position = ksFrame.ItemIndex;
        ngFrame.Height = ksFrame.Height;
        
        if (ksFrame.Properties != null && ksFrame.Properties.Count > 0)
        {
          ParseProperties(ngFrame, ksFrame.Properties);
        }

        await ngFrame.SaveAsync(context);

        if (ksFrame.Type == OrgDataWorkspaceFrameTypesEnum.orgDataWorkspaceFrameGroup)
        {
          return;
        }

        foreach (WorkspaceColumn ksColumn in ksFrame.Columns.Cast<WorkspaceColumn>().OrderBy(o => o.ItemIndex))
        {
          await ExportWorkspaceColumnAsync(ngFrame.ObjectId, ksColumn, context);
          ksColumn.ReleaseIfComObject();
        }
      }
    }

    /// <summary>
    /// Table layout frames get no nested columns; instead FrameObjectId stores the id of the
    /// frame's table layout.
    /// </summary>
    private async Task ExportWorkspaceFrameWithTableLayoutAsync(IWorkspaceColumn column, WorkspaceFrame ksFrame, DesignDataContext context)
    {
      using (WorkspaceColumnFrameMap ngFrame = new WorkspaceColumnFrameMap(ksFrame.ObjectId()))
      {
        ngFrame.Column = column;
        ngFrame.FrameObjectId = ksFrame.TableLayout.ObjectId();
        ngFrame.Position = ksFrame.ItemIndex;
        ngFrame.Height = ksFrame.Height;
        
        if (ksFrame.Properties != null && ksFrame.Properties.Count > 0)
        {
          ParseProperties(ngFrame, ksFrame.Properties);
        }

        await ngFrame.SaveAsync(context);
      }
    }

    /// <summary>
    /// Builds the same frame map as ExportWorkspaceFrameWithColumns, except that the properties are
    /// parsed after SaveAsync has run rather than before it.
    /// </summary>
    private async Task ParseWorkspaceFrameWithColumns(IWorkspaceColumn column, WorkspaceFrame ksFrame, DesignDataContext context)
    {
      using (WorkspaceColumnFrameMap ngFrame = new WorkspaceColumnFrameMap(ksFrame.ObjectId()))
      {
        ngFrame.Column = column;
        ngFrame.Position = ksFrame.ItemIndex;
        ngFrame.Height = ksFrame.Height;

        await ngFrame.SaveAsync(context);

        if (ksFrame.Properties != null && ksFrame.Properties.Count > 0)
        {
          ParseProperties(ngFrame, ksFrame.Properties.Cast<Property>());
        }

        if (ksFrame.Type == OrgDataWorkspaceFrameTypesEnum.orgDataWorkspaceFrameGroup)
        {
          return;
        }

        foreach (WorkspaceColumn ksColumn in ksFrame.Columns.Cast<WorkspaceColumn>().OrderBy(o=>o.ItemIndex))
        {
          await this.ExportWorkspaceColumnAsync(ngFrame.ObjectId, ksColumn, context);
          ksColumn.ReleaseIfComObject();
        }
      }
    }
  }
}
