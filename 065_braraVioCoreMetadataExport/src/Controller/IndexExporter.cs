/*
 * Exports the indexes of one source table into the target metadata. Each source index is looked up
 * by its object id; the stored descriptor is reused if one exists, and otherwise a new descriptor
 * is built from the source index's attributes. The index's properties are then copied, the
 * descriptor is saved, and progress and entry events are raised. A sub-progress Begin notice and
 * entity-executing and entity-executed events bracket the loop.
 */
using System;
using System.Linq;
using System.Threading.Tasks;
using braraVio.Common.Contracts.ComponentModel;
using braraVio.Core.Interop.Extensions;
using Autofac;
using braraVio.Common.Diagnostics;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Shared;
using braraVio.Common.Interop;
using braraVio.Core.MetadataExport.Diagnostics;
using braraVio.Core.MetadataExport.Properties;
using braraVio.Data.Contracts.Entity;
using braraVio.Interop.DbServer;
using Index = braraVio.Interop.DbServer.Index;

namespace braraVio.Core.MetadataExport.Controller
{
  /// <summary>
  /// Migration der Indexe von Tabellen
  /// </summary>
  public class IndexExporter : ExporterBase2
  {
    #region Vorbereitung

    public override void Initialize() => throw new NotSupportedException();

    /// <summary>
    /// Only ExportIndexesAsync is supported, and it needs a target descriptor and a source table
    /// for each call.
    /// </summary>
    public override int Execute() => throw new NotSupportedException("Removed - use ExecuteAsync() instead");

    #endregion

    #region Public Methods

    /// <summary>
    /// Migration Tabellen-Indexe
    /// </summary>
    /// <param name="targetTable">Metadaten der Tabelle</param>
    /// <param name="ksTable">pzServer-Sicht (Source)</param>
    public async Task ExportIndexesAsync(TableDescriptor targetTable, Table ksTable)
    {
      // The total comes from the source index collection and is used for both the sub-progress
      // header and the entity-executing event.
      int total = ksTable.Indexes.Count;

      OnSubProgressControl(ProgressControlAction.Begin, Resources.Header_Indexes, total);
      OnNotifyEntityExecuting(typeof(IIndexDescriptors), targetTable.Name, total);

      int count = 0;

      foreach (Index ksIndex in ksTable.Indexes.Cast<Index>())
      {
        var objectId = ksIndex.ObjectId();
        string name = ksIndex.Name;
        string title = ksIndex.Title;

        OnNotifyEntryExecuting(typeof(IIndexDescriptor), name);

        // If a stored IndexDescriptor is found, its fields are kept as loaded. The initializer
        // values apply only to a newly created descriptor, while the properties below are added in
        // both cases. A result that is not an IndexDescriptor leads to a new one being created.
        var tgIndex = (await MetadataFacade.GetIndexAsync(objectId, true)) as IndexDescriptor ??
                      new IndexDescriptor(objectId)
                      {
                        Name = name,
                        Title = title,
                        Comment = name + " (Imported from ODB)",
                        IsAutoCount = ksIndex.AutoCount,
                        IsUnique = ksIndex.Unique,
                        ParserExpression = ksIndex.ParserExpression(),
                        SqlExpression = ksIndex.SqlExpression,
                        Position = ksIndex.ItemIndex,
                        StaticTitle = ksIndex.StaticTitle,
                        StringLength = ksIndex.StringLength,
                        TableObjectId = ksTable.ObjectId(),
                        TitleExpression = ksIndex.TitleExpression()
                      };


        // Properties übertragen!
        if (ksIndex.Properties?.Count > 0)
          ParseProperties(tgIndex, ksIndex.Properties.OfType<Property>());

        await MetadataFacade.SaveAsync(tgIndex);

        // The count is incremented before it is reported, so after the first of 4 indexes the
        // sub-progress shows 1 of 4.
        OnNotifySubProgress(++count, total);

        OnNotifyEntryExecuted(typeof(IIndexDescriptor), name, count);

        ksIndex.ReleaseIfComObject();
      }
      // There is no exception handling here. A failing save propagates to the caller and skips
      // this event, so the count only covers indexes that were saved.
      OnNotifyEntityExecuted(typeof(IIndexDescriptors), targetTable.Name, count);
    }
    #endregion

    #region Konstruktoren

    /// <summary>
    /// Instanziierung der Klasse "IndexExporter".
    /// </summary>
    /// <param name="targetConnectionString">DB-Verbindungsstring (Ziel)</param>
    /// <param name="database">pzServer-Datenbank</param>
    public IndexExporter(string targetConnectionString, Database database) : base(targetConnectionString, database)
    {
    }

    #endregion

    #region private elements

    /// <summary>
    /// Resolved on first use from the base scope with ConnectionString and UserObjectId, then
    /// cached.
    /// </summary>
    private ISharedMetadataFacade MetadataFacade => _metadataFacade ??= Scope.Resolve<ISharedMetadataFacade>(new TypedParameter(typeof(string), ConnectionString), new TypedParameter(typeof(Guid), UserObjectId));

    private static readonly log4net.ILog _logger = LoggerExtensions.Logger(typeof(IndexExporter));

    #endregion

    private ISharedMetadataFacade _metadataFacade;
  }
}
