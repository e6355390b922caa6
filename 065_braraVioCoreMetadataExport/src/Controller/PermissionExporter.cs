/*
 * Copies permissions from the OrgDatabase into the security store through the security data
 * facade, and then records which permissions contain other permissions. ExecuteAsync runs two
 * passes in order. ExportPermissionsAsync creates or updates each permission inside one
 * transaction. MapSubPermissionsAsync then looks those saved permissions up by object id, so it
 * relies on the first pass having committed. Progress events go through the base class notify
 * methods, and failures are logged, reported to the user and rethrown.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.ExceptionServices;
using System.Text;
using System.Threading.Tasks;
using log4net;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Core.Interop.Extensions;
using braraVio.Core.MetadataExport.DataExtensions;
using braraVio.Core.MetadataExport.Diagnostics;
using braraVio.Core.MetadataExport.Properties;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Interop.Data;
using braraVio.Interop.DbServer;
using braraVio.Security.Contracts;
using braraVio.Security.Data;
using Permission = braraVio.Interop.DbServer.Permission;
using Property = braraVio.Interop.DbServer.Property;

namespace braraVio.Core.MetadataExport.Controller;

public class PermissionExporter : ExporterBase2
{
    /// <summary>
    /// Mask passed to get_Permissions; it decides both which permissions get a mapping and which of
    /// their members are read.
    /// </summary>
    private const OrgDbMemberPermissionsEnum UserMemberPermissions = OrgDbMemberPermissionsEnum.ORGDB_PERM_CONTAINING_EXPLICIT;

    private static readonly ILog _logger = typeof(PermissionExporter).Logger();
    private ISecurityDataFacade _securityFacade;

    /// <summary>
    /// Resolved from ISecurityContext on first access and cached, so both passes share one facade.
    /// </summary>
    private ISecurityDataFacade SecurityFacade => _securityFacade ?? (_securityFacade = ComponentFactory.GetService<braraVio.Security.Contracts.ISecurityContext>().SecurityDataFacade);

    public PermissionExporter(string targetConnectionString, Database database)
        : base(targetConnectionString, database)
    {
    }

    public override void Initialize()
    {
    }

    public override int Execute()
    {
        // Only the asynchronous path is implemented, so callers must use ExecuteAsync.
        throw new NotSupportedException();
    }

    public async Task<int> ExecuteAsync()
    {
        try
        {
            int ngExportCount = await ExportPermissionsAsync();
            // Runs only after the export pass, because mapping fetches each parent by id and
            // throws EntityNotFoundException if it was not saved.
            await MapSubPermissionsAsync();
            return ngExportCount;
        }
        catch (Exception ngException40_0)
        {
            _logger.Error(ngException40_0);
            // Any failure from either pass is logged first and then wrapped.
            throw new ExporterException(ngException40_0);
        }
    }

    private async Task<int> ExportPermissionsAsync()
    {
        int totalItemCount = OrgDatabase.Permissions.Count;
        OnNotifyEntityExecuting(typeof(IPermissions), null, totalItemCount);
        OnNotifyProgress(0, totalItemCount);
        int ngExportCount = 0;
        Permissions permissions = OrgDatabase.Permissions;
        // WindowsSD is copied only when the license has the ACL feature, even if the source
        // permission carries one.
        bool windowsSidSupported = OrgDatabase.get_LicenseHasFeature("ACL");
        try
        {
            await SecurityFacade.BeginTransactionAsync();
            foreach (Permission jsPermission in permissions.Cast<Permission>())
            {
                string name = jsPermission.Name;
                OnNotifyEntryExecuting(typeof(IPermission2), name, 0);
                // The id is the permission's own object id, so a rerun finds the permission saved before.
                Guid id = jsPermission.ObjectId();
                // An existing permission is reused and updated, and only a missing one is built
                // with FromKeyStorage(false).
                IPermission permission = await SecurityFacade.GetPermissionAsync(id, true) ?? jsPermission.FromKeyStorage(false);
                // The source name is stored as the de-DE translation.
                permission.AddTranslation("de-DE", name);
                if (windowsSidSupported && !string.IsNullOrEmpty(jsPermission.WindowsSD))
                {
                    permission.WindowsSid = jsPermission.WindowsSD;
                }

                if (jsPermission.Properties.Count > 0)
                {
                    ExportPermissionProperties(permission, jsPermission);
                }
                await SecurityFacade.SaveAsync(permission);
                // Incremented before notifying, so progress runs 1 to n of totalItemCount.
                OnNotifyProgress(++ngExportCount, totalItemCount);
                OnNotifyEntryExecuted(typeof(IPermission2), permission.Name, 0);
            }

            OnNotifyEntityExecuted(typeof(IPermissions), null, ngExportCount);
            // Commits only after every permission has saved; an exception at any point rolls back
            // the whole batch.
            await SecurityFacade.CommitTransactionAsync();
        }
        catch (Exception exception)
        {
            await SecurityFacade.RollbackTransactionAsync();
            OnUserMessage(Resources.FailedErrorLogged, UserMessageSeverity.Error);
            // Rethrows with the original stack trace, so the return below is reached only on
            // success.
            ExceptionDispatchInfo.Capture(exception).Throw();
        }
        return ngExportCount;
    }

    /// <summary>
    /// Copies each name and value pair onto the entity and reports how many were added.
    /// </summary>
    private void ExportPermissionProperties(IEntityWithProperties ngPermission, braraVio.Interop.DbServer.Permission ksPermission)
    {
        OnNotifyEntityExecuting(typeof(IDataProperties), ksPermission.Name, ksPermission.Properties.Count);
        int nProps = 0;
        foreach (Property property in ksPermission.Properties.Cast<Property>())
        {
            ngPermission.AddProperty(property.Name, property.Value);
            nProps++;
        }

        OnNotifyEntityExecuted(typeof(IDataProperties), ksPermission.Name, nProps);
    }

    private async Task MapSubPermissionsAsync()
    {
        Permissions permissions = OrgDatabase.Permissions;
        int mapKeyCount = 0;
        // Keeps only permissions that have at least one member under the mask; those without
        // members keep their stored sub-permissions untouched.
        IEnumerable<Permission> okPermsWithUsers = permissions.Cast<Permission>().Where((Permission p) => p.get_Permissions(UserMemberPermissions).Count > 0);
        OnNotifyEntityExecuting(typeof(PermissionsMap), null, okPermsWithUsers.Count());
        try
        {
            foreach (Permission jsPermission in permissions.Cast<Permission>().Where((Permission p) => p.get_Permissions(UserMemberPermissions).Count > 0))
            {
                Guid id = jsPermission.ObjectId();
                IPermission permission = await SecurityFacade.GetPermissionAsync(id, true);
                // A missing parent aborts the whole mapping pass.
                if (permission == null)
                {
                    throw new EntityNotFoundException(id);
                }
                // Cleared before re-adding, so a rerun replaces the stored list instead of adding
                // to it.
                permission.ClearPermissions();

                int itemCount = 0;
                MemberPermissions memberPermissions = jsPermission.get_Permissions(UserMemberPermissions);
                foreach (Permission subPerm in memberPermissions.Cast<Permission>())
                {
                    string subPermName = subPerm.Name;
                    Guid subPermId = subPerm.ObjectId();
                    OnNotifyEntryExecuting(typeof(PermissionsMap), permission.Name + " -> " + subPermName, 0);
                    IPermission subPermission = await SecurityFacade.GetPermissionAsync(subPermId, true);
                    // A missing sub-permission is reported and skipped, not fatal; for example,
                    // three members with one missing give an itemCount of 2.
                    if (subPermission == null)
                    {
                        OnUserMessage("Sub-Permission " + subPermName + "|" + subPermId.ToStringWithoutBraces() + " not found");
                        continue;
                    }
                    permission.AddPermission(subPermission);
                    itemCount++;
                    subPermName = null;
                }

                // Saved per parent, and this pass opens no transaction of its own, so parents
                // updated before a failure stay updated.
                await SecurityFacade.UpdateSubPermissionsAsync(permission);
                OnNotifyEntryExecuted(typeof(PermissionsMap), null, itemCount);
                mapKeyCount++;
            }

            OnNotifyEntityExecuted(typeof(PermissionsMap), null, mapKeyCount);
        }
        catch (Exception ex2)
        {
            _logger.Error(ex2);
            OnUserMessage(Resources.FailedErrorLogged, UserMessageSeverity.Error);
            // Rethrown unchanged after logging; ExecuteAsync then wraps it in ExporterException.
            throw;
        }
    }
}
