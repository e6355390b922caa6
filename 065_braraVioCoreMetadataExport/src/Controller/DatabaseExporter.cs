/*
 * Copies the database-level properties and the database read and write permissions from a source
 * Database into the target metadata store. ExecuteAsync reuses a stored property whose name
 * matches case-insensitively, or creates a new one, and gathers all of them into one PropertyGroup
 * that is saved in a single call before the facade's properties are refreshed.
 * ExportDatabasePermissionsAsync first clears the instance's stored accesses and then turns each
 * permission object into a shared access vector saved through the security facade. Both facades
 * are resolved lazily from the base class scope and then cached for the exporter's lifetime.
 */
using System;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using Autofac;
using braraVio.Common.Diagnostics;
using braraVio.Common.Interop;
using braraVio.Core.Interop.Extensions;
using braraVio.Core.MetadataExport.Diagnostics;
using braraVio.Core.MetadataExport.Properties;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Interop.DbServer;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Shared;
using braraVio.Security.Contracts;
using braraVio.Security.Shared;

namespace braraVio.Core.MetadataExport.Controller
{
  /// <summary>
  /// Klasse zur Migration ("Export") einer braraVio-Datenbank
  /// </summary>
  public class DatabaseExporter : ExporterBase2
  {
    #region Public methods

    /// <summary>
    /// Start des Exports der Datenbankeigenschaften 
    /// </summary>
    public async Task ExecuteAsync()
    {
      _logger.Debug("Executing Import of Database Properties");

      var ksDatabase = OrgDatabase;
      var ksProperties = ksDatabase.Properties;

      // The total is 0 when the source has no property collection. With a null or empty collection
      // the method returns before any event is raised or anything is saved.
      int total = ksProperties?.Count ?? 0;
      int count = 0;

      if (ksProperties == null || total <= 0)
        return;

      // Events come in this order: one entity-executing event with the total, then for each
      // property an entry-executing event, an entry-executed event with the running count and a
      // progress event. For example, after the second of 5 properties the progress event reports 2
      // of 5.
      OnNotifyEntityExecuting(typeof(IDataProperties), "Database", total);

      try
      {
        var instanceId = await MetadataFacade.GetInstanceIdAsync();

        var tgPropertyGroup = new PropertyGroup(instanceId);

        foreach (Property ksProperty in ksProperties.Cast<Property>())
        {
          string propertyName = ksProperty.Name;

          OnNotifyEntryExecuting(typeof(IDataProperty), propertyName, 0);

          // A stored property is found by case-insensitive name. If it is found but is not a
          // DataProperty, the cast yields null and a new DataProperty is created instead. In
          // either case only its Value is overwritten with the source value.
          var tgProperty = MetadataFacade.Properties.FirstOrDefault(p => p.Name.Equals(ksProperty.Name, StringComparison.OrdinalIgnoreCase)) as DataProperty ??
                           new DataProperty(instanceId) { Name = propertyName };

          tgProperty.Value = ksProperty.Value;

          tgPropertyGroup.PropertyInstances.Add(tgProperty);

          OnNotifyEntryExecuted(typeof(IDataProperty), propertyName, ++count);
          OnNotifyProgress(count, total);

          ksProperty.ReleaseIfComObject();
        }

        // All properties are saved in one call after the loop. If this save fails, none of them is
        // stored, and no entity-executed event or refresh happens.
        await MetadataFacade.SaveAsync(tgPropertyGroup);

        OnNotifyEntityExecuted(typeof(IDataProperties), "Database", count);
        // Refresh
        await MetadataFacade.RefreshPropertiesAsync();

        ksProperties.ReleaseIfComObject();
      }
      catch (Exception ex)
      {
        _logger.Error(ex, "FAILED exporting the database properties");

        // Any failure inside the try block is logged and then rethrown wrapped in an
        // ExporterException.
        throw new ExporterException(ex);
      }
    }

    /// <summary>
    /// Export des Leseschutz und des Schreibschutz. Überschreibt die Standart-Berechtigungen für den
    /// lesenden und schreibenden Zugriff.
    /// </summary>
    public async Task ExportDatabasePermissionsAsync()
    {
      OnNotifyEntityExecuting(typeof(IPermissions));

      int count = 0;

      var readPermission = OrgDatabase.ReadPermission();

      var writePermission = OrgDatabase.WritePermission();

      // Clear existing permissions
      await MetadataFacade.ClearAccessAsync(null, MetadataFacade.InstanceId);

      // The clear call has already run by this point. When neither permission is set, the cleared
      // state stays as it is and no entity-executed event is raised.
      if (readPermission == null && writePermission == null)
        return;

      // When both permissions refer to the same object, one access vector gets both the read and
      // update flags and is saved once. The count is still raised by 2, so the reported total
      // matches the case of two separate objects.
      if (readPermission != null && writePermission != null && readPermission.ObjectId() == writePermission.ObjectId())
      {
        var objectId = readPermission.ObjectId();
        var tgAccessVector = MetadataFacade.ReferencingAccessors.FirstOrDefault(p => p.OwnerObjectId == objectId) ??
                             new SharedAccessVector(objectId, MetadataFacade.InstanceId);

        tgAccessVector.IsCanRead = true;
        tgAccessVector.IsCanUpdate = true;

        OnNotifyEntryExecuting(typeof(IPermission2), readPermission.Name);

        await SecurityDataFacade.SaveAsync(tgAccessVector);

        OnNotifyEntryExecuted(typeof(IPermission2), readPermission.Name);

        count += 2;
        OnNotifyEntityExecuted(typeof(IPermissions), count: count);
        return;
      }

      // When the permissions refer to different objects, each vector gets only its own flag set to
      // true. Any flags already set on an existing vector are left unchanged.
      if (readPermission != null)
      {
        var objectId = readPermission.ObjectId();
        var tgAccessVector = MetadataFacade.ReferencingAccessors.FirstOrDefault(p => p.OwnerObjectId == objectId) ??
                             new SharedAccessVector(objectId, MetadataFacade.InstanceId);

        tgAccessVector.IsCanRead = true;

        OnNotifyEntryExecuting(typeof(IPermission2), readPermission.Name);

        await SecurityDataFacade.SaveAsync(tgAccessVector);

        OnNotifyEntryExecuted(typeof(IPermission2), readPermission.Name);

        count++;
      }
      if (writePermission != null)
      {
        var objectId = writePermission.ObjectId();
        var tgAccessVector = MetadataFacade.ReferencingAccessors.FirstOrDefault(p => p.OwnerObjectId == objectId) ??
                             new SharedAccessVector(objectId, MetadataFacade.InstanceId);

        tgAccessVector.IsCanUpdate = true;

        OnNotifyEntryExecuting(typeof(IPermission2), writePermission.Name, 1);

        await SecurityDataFacade.SaveAsync(tgAccessVector);

        OnNotifyEntryExecuted(typeof(IPermission2), writePermission.Name, 1);
        count++;
      }
      OnNotifyEntityExecuted(typeof(IPermissions), count: count);
    }

    #endregion

    #region Vorbereitung

    /// <summary>
    /// Only the async entry points are usable on this exporter. The synchronous Initialize and
    /// Execute both throw NotSupportedException.
    /// </summary>
    public override void Initialize()
    {
      throw new NotSupportedException();
    }

    #endregion

    #region Konstruktoren

    /// <summary>
    /// Instanziierung der Klasse "DatabaseExporter".
    /// </summary>
    /// <param name="targetConnectionString">DB-Verbindungsstring (Ziel)</param>
    /// <param name="database">pzServer-Datenbank</param>
    public DatabaseExporter(string targetConnectionString, Database database) : base(targetConnectionString, database)
    {
    }

    #endregion

    #region private elements

    /// <summary>
    /// Resolved once, with the current ConnectionString and UserObjectId passed as typed
    /// parameters. A UserObjectId that is changed after the first access is not picked up.
    /// </summary>
    private ISecurityDataFacade SecurityDataFacade => _securityDataFacade ??= Scope.Resolve<ISecurityDataFacade>(new TypedParameter(typeof(string), ConnectionString), new TypedParameter(typeof(Guid), UserObjectId));


    private ISharedMetadataFacade MetadataFacade => _metadataFacade ??= Scope.Resolve<ISharedMetadataFacade>(new TypedParameter(typeof(string), ConnectionString), new TypedParameter(typeof(Guid), UserObjectId));

    private static readonly log4net.ILog _logger = LoggerExtensions.Logger(typeof(DatabaseExporter));

    #endregion

    public override int Execute()
    {
      throw new NotSupportedException();
    }

    private ISecurityDataFacade _securityDataFacade;
    private ISharedMetadataFacade _metadataFacade;
  }
}
