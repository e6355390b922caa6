/*
 * Copies every relation of the source database into the metadata store as a relation descriptor.
 * It sends overall progress, per-relation notifications, and a nested property notification when a
 * relation has properties. If a descriptor already exists under the relation's object id, it is
 * reused. Otherwise a new one is built from the master and detail table and index ids and the
 * primary flag. Errors are logged and wrapped in an ExporterException. On success the number of
 * saved relations is returned.
 */
#region using

using log4net;

using braraVio.Common.Diagnostics;
using braraVio.Common.Interop;
using braraVio.Core.Interop.Extensions;
using braraVio.Core.MetadataExport.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Interop.DbServer;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Shared;

using Autofac;

using System;
using System.Linq;
using System.Threading.Tasks;

#endregion

namespace braraVio.Core.MetadataExport.Controller;

public class RelationsExporter : ExporterBase2
{
	public RelationsExporter(string targetConnectionString, Database database) : base(targetConnectionString, database)
	{
	}
	#region overrides

	public override void Initialize()
	{
		throw new NotSupportedException();
	}

	public override int Execute()
	{
		throw new NotSupportedException();
	}

	public async Task<int> ExecuteAsync()
	{
		_logger.Debug("Executing RelationsExporter");
		var count = 0;
		try
		{
			var rels = OrgDatabase.Relations;
			var total = rels.Count;
			OnNotifyProgress(count, total);
			OnNotifyEntityExecuting(typeof(IRelationDescriptors), null, rels.Count);
			//
			// iterate through relations
			//
			foreach (var ksRelation in rels.Cast<Relation>())
			{
				OnNotifyEntryExecuting(typeof(IRelationDescriptor), null);

				var id = ksRelation.ObjectId();
				// Table and index ids and the primary flag are taken from the source only when a
				// new descriptor is created. An existing descriptor gets only the source's
				// properties added.
				var r = await MetadataFacade.GetRelationAsync(id) as RelationDescriptor ??
						new RelationDescriptor
						{
							DetailIndexObjectId = ksRelation.DetailIndex.ObjectId(),
							DetailTableObjectId = ksRelation.DetailTable.ObjectId(),
							MasterIndexObjectId = ksRelation.MasterIndex.ObjectId(),
							MasterTableObjectId = ksRelation.MasterTable.ObjectId(),
							IsPrimary = ksRelation.Primary
						};
				//
				// add properties
				//
				if (ksRelation.Properties.Count > 0)
				{
					// The nested property notifications are raised only for relations that have at
					// least one property.
					OnNotifyEntityExecuting(typeof(IDataProperties), null, ksRelation.Properties.Count);
					var propCount = ParseProperties(r, ksRelation.Properties.Cast<Property>());
					OnNotifyEntityExecuted(typeof(IDataProperties), null, propCount);
				}
				//
				// persist
				//
				await MetadataFacade.SaveAsync(r);
				count++;
				OnNotifyProgress(count, total);
				OnNotifyEntryExecuted(typeof(IRelationDescriptor), null, count);
				// The COM wrapper for the relation is released after it has been saved and
				// reported.
				ksRelation.ReleaseIfComObject();
			} // foreach
			OnNotifyEntityExecuted(typeof(IRelationDescriptors), null, count);
			// The returned count equals the number of relations saved, which matches total when
			// none fail.
			return count;
		}
		catch (Exception ex)
		{
			_logger.Error(ex);
			throw new ExporterException(ex);
		}
	}

	#endregion
	#region fields
	private static readonly ILog _logger = LoggerExtensions.Logger(typeof(RelationsExporter));
	private ISharedMetadataFacade _metadataFacade;
	#endregion
	#region properties

	private ISharedMetadataFacade MetadataFacade =>
		_metadataFacade ??= Scope.Resolve<ISharedMetadataFacade>(new TypedParameter(typeof(string), ConnectionString),
			new TypedParameter(typeof(Guid), UserObjectId));

	#endregion
}
