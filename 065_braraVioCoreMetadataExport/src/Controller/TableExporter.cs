/*
 * Copies every table of a source database into table descriptors stored through a shared metadata
 * facade. ExecuteAsync walks the source tables and hands each one to ExportTableAsync. For each
 * table that method loads or builds the descriptor, reads its properties, translations and fields,
 * saves it, then runs nested exporters for indexes, expressions and user marks, applies
 * permissions, and saves again. The facade is resolved once, cached in a field and registered with
 * the component factory, so later lookups find it there. Progress and entity events are raised
 * around each step, and nested exporters have their events forwarded to this instance's handlers
 * while they run.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Threading.Tasks;
using Autofac;
using log4net;
using braraVio.Common.Contracts.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Common.Interop;
using braraVio.Core.Exporter.ComponentModel;
using braraVio.Core.Exporter.Diagnostics;
using braraVio.Core.Interop;
using braraVio.Core.Interop.Extensions;
using braraVio.Core.MetadataExport.DataExtensions;
using braraVio.Core.MetadataExport.Diagnostics;
using braraVio.Core.MetadataExport.Properties;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Shared;
using braraVio.Metadata.Shared.Behaviors;
using DS = braraVio.Common.ComponentModel.ComponentFactory;
using OD = braraVio.Interop.DbServer;

namespace braraVio.Core.MetadataExport.Controller
{
	/// <summary>
	/// Class TableExporter. Exports the tables of the source database. Uses: OD.Table
	/// </summary>
	public class TableExporter : ExporterBase2
	{
		#region Constants and Fields

		/// <summary>
		/// The target object id tag
		/// </summary>
		public const string TargetObjectIdTag = "TargetObjectId";

		/// <summary>
		/// The target title tag
		/// </summary>
		public const string TargetTitleTag = "TargetTitle";

		/// <summary>
		/// The path field property name
		/// </summary>
		public const string PathFieldPropertyName = "OSOVW_IsPathField";

		/// <summary>
		/// The subject field property name
		/// </summary>
		public const string SubjectFieldPropertyName = "OSOVW_IsSubjectField";

		private static readonly ILog _logger = typeof (TableExporter).Logger();

		/// <summary>
		/// Null until MetadataFacade is first read; after that every call on this instance uses the
		/// same facade.
		/// </summary>
		private ISharedMetadataFacade _metadataFacade;

		#endregion

		#region Constructors

		/// <summary>
		/// Initializes a new instance of the <see cref="TableExporter"/> class.
		/// </summary>
		/// <param name="targetConnectionString">The target connection string.</param>
		/// <param name="database">The source database.</param>
		/// <param name="limitUserMarks">The number of UserMarks to import.</param>
		public TableExporter(string targetConnectionString, OD.Database database, int limitUserMarks)
			: base(targetConnectionString, database)
		{
			// Passed unchanged to UserMarksExporter for every table that has user marks.
			LimitUserMarks = limitUserMarks;
		}

		#endregion

		#region Properties

		/// <summary>
		/// Gets the metadata facade.
		/// </summary>
		/// <value>The metadata facade.</value>
		private ISharedMetadataFacade MetadataFacade
		{
			get
			{
				// Lookup order is this cache, then the component factory registry, then a fresh
				// Autofac resolve. So a facade registered by another instance is reused here.
				if (_metadataFacade != null)
				{
					return _metadataFacade;
				}
				_metadataFacade = DS.HasService<ISharedMetadataFacade>()
					? DS.GetService<ISharedMetadataFacade>()
					: null;

				if (_metadataFacade == null)
				{
					// Scope must be non-null when the registry has no facade. ConnectionString and
					// UserObjectId are passed as typed constructor parameters, so UserObjectId has
					// to be set before the first access.
					_metadataFacade = Scope!.Resolve<ISharedMetadataFacade>(
						new TypedParameter(typeof (string), ConnectionString),
						new TypedParameter(typeof (Guid), UserObjectId));

					// Registering the new facade makes the DS.HasService check in the step above
					// succeed for later lookups.
					DS.AssignService(_metadataFacade);
				}
				return _metadataFacade;
			}
		}

		/// <summary>Gets the limit of user marks to export.</summary>
		/// <value>The limit of user marks.</value>
		public int LimitUserMarks { get; }

		#endregion

		#region Methods

		/// <summary>
		/// Not supported.
		/// </summary>
		/// <exception cref="NotSupportedException"></exception>
		public override void Initialize() => throw new NotSupportedException();

		/// <summary>
		/// Executes this instance.
		/// </summary>
		/// <returns>System.Int32.</returns>
		[Obsolete("Removed - use ExecuteAsync() instead")]
		public override int Execute() => throw new NotSupportedException("Removed - use ExecuteAsync() instead");

		/// <summary>
		/// Asynchronously runs the table exporter.
		/// </summary>
		/// <returns>Task&lt;System.Int32&gt;.</returns>
		/// <exception cref="ExporterException"></exception>
		public async Task<int> ExecuteAsync()
		{
			_logger.Debug("Executing TableExporter");

			var count = 0;
			var hasService = DS.HasService<ISharedMetadataFacade>();

			try
			{
				// OrgDatabase is assumed non-null here; a null value throws and is wrapped like
				// any other failure below.
				var ksTables = OrgDatabase!.Tables;
				var total = ksTables.Count;
				OnNotifyProgress(0, total);
				OnNotifyEntityExecuting(typeof (ITableDescriptors), null, total);

				// Tables are exported one at a time in source order, so count equals the number of
				// tables finished. A failure stops the loop, and tables already saved are not
				// undone here.
				foreach (var ksTable in ksTables.Cast<OD.Table>())
				{
					await ExportTableAsync(ksTable);

					count++;
					OnNotifyProgress(count, total);
					OnNotifyEntryExecuted(typeof (ITableDescriptor), ksTable.Name, count);
				}
				OnNotifyEntityExecuted(typeof (ITableDescriptors), null, count);
				return count;
			}
			catch (Exception ex)
			{
				// Every failure, including one from a nested exporter, reaches the caller as an
				// ExporterException.
				_logger.Error(ex);
				throw new ExporterException(ex);
			}
		}

		/// <summary>
		/// Exports the table asynchronously.
		/// </summary>
		/// <param name="ksTable">The ks table.</param>
		/// <returns></returns>
		public async Task ExportTableAsync(OD.Table ksTable)
		{
			// These four collections are fetched before the try so the finally block can release
			// them even when the export fails part way.
			var ksIndexes = ksTable.Indexes;
			var ksSumExpressions = ksTable.SumExpressions;
			var ksUserMarkExpressions = ksTable.UserMarkExpressions;
			var ksUserMarks = ksTable.UserMarks;

			_logger.Debug($"ExportTable '{ksTable.Name}' ***async***");

			try
			{
				OnNotifyEntryExecuting(new ExportEventArgs(typeof (ITableDescriptor), ksTable.Name));

				var targetTableObjectId = ksTable.ObjectId();

				var targetTable = await MetadataFacade.GetTableDescriptorAsync(targetTableObjectId, true);
#pragma warning disable CS0183
				// A null result, or one that is not a TableDescriptor, leads to a new descriptor
				// built from the source table. An existing descriptor is updated in place instead.
				if (!(targetTable is TableDescriptor ngTable))
#pragma warning restore CS0183
				{
					ngTable = ksTable.FromOdb();
				}

				// The executing event always reports the source property count, even 0. The
				// executed event only fires when there was at least one property.
				OnNotifyEntityExecuting(typeof (IDataProperties), ngTable.Name, ksTable.Properties.Count);
				if (ksTable.Properties.Count > 0)
				{
					var properties = ParseProperties(ngTable, ksTable.Properties.Cast<OD.Property>());
					OnNotifyEntityExecuted(typeof (IDataProperties), ngTable.Name, properties);
				}

				await ExportTranslationsAsync(ngTable, MetadataFacade);

				// Fields must be exported before the path and subject lookups below, because those
				// scan ngTable.FieldDescriptors.
				await ExportFieldsAsync (ngTable, ksTable);

				// Only the first field carrying an OSOVW_IsPathField property (any casing) is
				// checked. If that property is false, a later field set to true is ignored.
				var fieldWithPath = ngTable.FieldDescriptors.Cast<FieldDescriptor>()
					.FirstOrDefault(p =>
						p.PropertyGroup.Properties.Any(a =>
							a.Name.Equals(PathFieldPropertyName, StringComparison.InvariantCultureIgnoreCase)));

				var value1 = fieldWithPath?.PropertyGroup[PathFieldPropertyName]?.Value;

				// The value must be a boxed bool true. A string such as "true" does not set the
				// grouping field.
				if (value1 is bool && (bool) value1)
				{
					ngTable.GroupingFieldObjectId = fieldWithPath.ObjectId;
				}

				var fieldWithSubject = ngTable.FieldDescriptors.Cast<FieldDescriptor>()
					.FirstOrDefault(p =>
						p.PropertyGroup.Properties.Any(a =>
							a.Name.Equals(SubjectFieldPropertyName, StringComparison.InvariantCultureIgnoreCase)));

				var value2 = fieldWithSubject?.PropertyGroup[SubjectFieldPropertyName]?.Value;

				if (value2 is bool && (bool) value2)
				{
					ngTable.SubjectFieldObjectId = fieldWithSubject.ObjectId;
				}

				// This first save happens before indexes, permissions, expressions and user marks
				// are exported. The save at the end persists the permission ids set on ngTable and
				// its fields in between.
				await MetadataFacade.SaveAsync(ngTable);

				if (ksIndexes.Count > 0)
				{
					await ExportIndexesAsync(ngTable, ksTable);
				}

				// Table permissions are handled on every run, unlike the optional parts guarded by
				// counts.
				await ExportTablePermissionsAsync (ngTable, ksTable);

				if (ksUserMarkExpressions.Count > 0)
				{
					await ExportUserMarkExpressionsAsync(ngTable, ksTable);
				}

				if (ksSumExpressions.Count > 0)
				{
					await ExportSumExpressionsAsync(ngTable, ksTable);
				}

				// Field permissions come after ExportFieldsAsync, so that ngTable.FieldDescriptors
				// already holds a descriptor for each source field.
				foreach (var ksField in ksTable.Fields.Cast<OD.Field>())
				{
					await ExportFieldPermissionsAsync(ngTable.FieldDescriptors, ksField);
				}

				if (ksUserMarks.Count > 0)
				{
					await ExportUserMarksAsync(ngTable, ksTable, LimitUserMarks);
				}

				await MetadataFacade.SaveAsync(ngTable);
			}
			finally
			{
				// Runs whether the export succeeded or threw.
				ksIndexes.ReleaseIfComObject();
				ksSumExpressions.ReleaseIfComObject();
				ksUserMarkExpressions.ReleaseIfComObject();
				ksUserMarks.ReleaseIfComObject();
			}
		}

		/// <summary>
		/// Read and write are handled the same way. The permission's object id is stored on the
		/// descriptor whose ObjectId matches the source field, and access is granted in the
		/// matching mode. If no descriptor matches, or fieldDescriptors is null, only the grant is
		/// made.
		/// </summary>
		private async Task ExportFieldPermissionsAsync(
			IEnumerable<IFieldDescriptor> fieldDescriptors,
			OD.Field ksField)
		{
			if (ksField.ReadPermission() != null)
			{
				var readPermissionObjectId = ksField.ReadPermission()
					.ObjectId();

				fieldDescriptors?.FirstOrDefault(p => p.ObjectId == ksField.ObjectId())?
					.ApplyAndReturn(p => p.ReadPermissionObjectId = readPermissionObjectId);

				await MetadataFacade.GrantAccessAsync(readPermissionObjectId, ksField.ObjectId(), AccessMode.Read);
			}

			if (ksField.WritePermission() != null)
			{
				var writePermissionObjectId = ksField.WritePermission()
					.ObjectId();

				fieldDescriptors?.FirstOrDefault(p => p.ObjectId == ksField.ObjectId())?
					.ApplyAndReturn(p => p.UpdatePermissionObjectId = writePermissionObjectId);

				await MetadataFacade.GrantAccessAsync(writePermissionObjectId, ksField.ObjectId(), AccessMode.Write);
			}
		}

		/// <summary>
		/// Exports the fields.
		/// </summary>
		/// <param name="targetTable">The target table.</param>
		/// <param name="ksTable">The ks table.</param>
		private async Task ExportFieldsAsync(
			TableDescriptor targetTable,
			OD.Table ksTable)
		{
			// Adds or updates one field descriptor per source field on targetTable. Nothing is
			// saved here; the caller saves the table afterwards.
			var ksFields = ksTable.Fields;
			var total = ksFields.Count;
			// Sub-progress is sized by the full collection count, while the loop below skips items
			// that are not OD.Field.
			OnSubProgressControl(ProgressControlAction.Initialize, Resources.Header_Fields, total);
			OnNotifyEntityExecuting(typeof (IFieldDescriptors), targetTable.Name, total);

			var count = 0;

			foreach (var ksField in ksFields.OfType<OD.Field>())
			{
				OnNotifyEntryExecuting(typeof (IFieldDescriptor), ksField.Name, 0);

				var odbFieldObjectId = ksField.ObjectId();

				// Find the existing field descriptor in the list
				var targetField = await targetTable.FieldDescriptors.FindAsync(odbFieldObjectId) as FieldDescriptor;

				// A field missing from the descriptor is built from the source and tied to the
				// table through targetTable.ObjectId.
				if (targetField == null)
				{
					targetField = (FieldDescriptor) ksField.FromOdb(targetTable.ObjectId);
				}

				targetTable.AddFieldDescriptor(targetField);

				if (ksField.Properties.Count > 0)
				{
					ParseProperties(targetField, ksField.Properties.Cast<OD.Property>());
				}

				count++;
				OnNotifySubProgress(count, total);
				OnNotifyEntryExecuted(typeof (IFieldDescriptor), ksField.Name, count);
				// Each source field is released right after use, because the enumerator hands out
				// a new item for each pass.
				ksField.ReleaseIfComObject();
			}
			OnNotifyEntityExecuted(typeof (IFieldDescriptors), targetTable.Name, count);
			ksFields.ReleaseIfComObject();
		}

		/// <summary>
		/// Exports the indexes.
		/// </summary>
		/// <param name="targetTable">The target table.</param>
		/// <param name="ksTable">The ks table.</param>
		/// <returns></returns>
		private async Task ExportIndexesAsync(
			TableDescriptor targetTable,
			OD.Table ksTable)
		{
			// The exporter is disposed when the method leaves, on success or failure. Only
			// sub-progress events are forwarded from it.
			await using var exporter = new IndexExporter(ConnectionString, OrgDatabase)
			{
				UserObjectId = UserObjectId
			};
			exporter.ControlSubProgress += OnSubProgressControl;
			exporter.NotifySubProgress += OnNotifySubProgress;

			await exporter.ExportIndexesAsync(targetTable, ksTable);

			// Handlers are detached only when the export returns normally; on an exception the
			// exporter is still disposed by await using.
			exporter.NotifySubProgress -= OnNotifySubProgress;
			exporter.ControlSubProgress -= OnSubProgressControl;
		}

		/// <summary>
		/// Exports the sum expressions asynchronously.
		/// </summary>
		/// <param name="targetTable">The target table.</param>
		/// <param name="ksTable">The ks table.</param>
		/// <returns></returns>
		private async Task ExportSumExpressionsAsync(
			ITableDetails targetTable,
			OD.Table ksTable)
		{
			// Unlike the index exporter, this one also forwards entity events and user messages to
			// this instance's listeners.
			await using var exporter = new SumExpressionsExporter(ConnectionString, OrgDatabase)
			{
				UserObjectId = UserObjectId
			};
			exporter.EntityExecuting += OnNotifyEntityExecuting;
			exporter.EntityExecuted += OnNotifyEntityExecuted;
			exporter.ControlSubProgress += OnSubProgressControl;
			exporter.NotifySubProgress += OnNotifySubProgress;
			exporter.UserMessage += OnUserMessage;

			await exporter.ExecuteAsync(targetTable, ksTable);

			exporter.UserMessage -= OnUserMessage;
			exporter.NotifySubProgress -= OnNotifySubProgress;
			exporter.ControlSubProgress -= OnSubProgressControl;
			exporter.EntityExecuted -= OnNotifyEntityExecuted;
			exporter.EntityExecuting -= OnNotifyEntityExecuting;
		}

		/// <summary>Exports the table permissions asynchronously.</summary>
		/// <param name="targetTable">The target table.</param>
		/// <param name="ksTable">The ks table.</param>
		private async Task ExportTablePermissionsAsync(TableDescriptor targetTable, OD.Table ksTable)
		{
			// Runs before any grant, so the grants made below follow it.
			await MetadataFacade.ClearAccessAsync(null, targetTable.ObjectId, false);

			// Source permissions map to descriptor properties and access modes this way: delete to
			// DeletePermissionObjectId/Delete, insert to CreatePermissionObjectId/Create, read to
			// ReadPermissionObjectId/Read, and write to UpdatePermissionObjectId/Write. Each
			// missing permission is skipped.
			if (ksTable.DeletePermission() != null)
			{
				var deletePermissionObjectId = ksTable.DeletePermission().ObjectId();
				targetTable.DeletePermissionObjectId = deletePermissionObjectId;
				await MetadataFacade.GrantAccessAsync(deletePermissionObjectId, targetTable.ObjectId, AccessMode.Delete);
			}

			if (ksTable.InsertPermission() != null)
			{
				var insertPermissionObjectId = ksTable.InsertPermission().ObjectId();
				targetTable.CreatePermissionObjectId = insertPermissionObjectId;
				await MetadataFacade.GrantAccessAsync(insertPermissionObjectId, targetTable.ObjectId, AccessMode.Create);
			}

			if (ksTable.ReadPermission() != null)
			{
				var readPermissionObjectId = ksTable.ReadPermission().ObjectId();
				targetTable.ReadPermissionObjectId = readPermissionObjectId;
				await MetadataFacade.GrantAccessAsync(readPermissionObjectId, targetTable.ObjectId, AccessMode.Read);
			}

			if (ksTable.WritePermission() != null)
			{
				var writePermissionObjectId = ksTable.WritePermission().ObjectId();
				targetTable.UpdatePermissionObjectId = writePermissionObjectId;
				await MetadataFacade.GrantAccessAsync(writePermissionObjectId, targetTable.ObjectId, AccessMode.Write);
			}
		}

		/// <summary>Exports the user mark expressions asynchronously.</summary>
		/// <param name="targetTable">The target table.</param>
		/// <param name="ksTable">The table.</param>
		private async Task ExportUserMarkExpressionsAsync(TableDescriptor targetTable, OD.Table ksTable)
		{
			// The executing event reports the number of source expressions. The executed event
			// reports index, which counts exporter runs, so with 5 expressions the events show 5
			// and then 1.
			var count = ksTable.UserMarkExpressions.Count;
			OnNotifyEntityExecuting(typeof (IUserMarkExpressions), targetTable.Name, count);

			var index = 0;
			await using var exporter = new UserMarkExpressionsExporter(ConnectionString, OrgDatabase)
			{
				UserObjectId = UserObjectId
			};
			exporter.ControlSubProgress += OnSubProgressControl;
			exporter.NotifySubProgress += OnNotifySubProgress;
			exporter.UserMessage += OnUserMessage;

			await exporter.ExecuteAsync(targetTable, ksTable);

			// Reached only when the nested export returns normally; an exception skips the
			// executed notification.
			index++;
			exporter.UserMessage -= OnUserMessage;
			exporter.NotifySubProgress -= OnNotifySubProgress;
			exporter.ControlSubProgress -= OnSubProgressControl;
			OnNotifyEntityExecuted(typeof (IUserMarkExpressions), targetTable.Name, index);
		}

		/// <summary>
		/// Exports the user marks asynchronously.
		/// </summary>
		/// <param name="targetTable">The target table.</param>
		/// <param name="ksTable">The ks table.</param>
		/// <param name="limitUserMarks">The number of UserMarks to import.</param>
		/// <returns></returns>
		private async Task ExportUserMarksAsync(
			ITableDetails targetTable,
			OD.Table ksTable,
			int limitUserMarks)
		{
			// The executing event reports the source user mark count, before limitUserMarks is
			// applied.
			OnNotifyEntityExecuting(typeof(IUserMarks), targetTable.Name, ksTable.UserMarks.Count);

			var count = 0;
			await using var exporter = new UserMarksExporter(ConnectionString, OrgDatabase, limitUserMarks)
			{
				UserObjectId = UserObjectId
			};
			exporter.ControlSubProgress += OnSubProgressControl;
			exporter.NotifySubProgress += OnNotifySubProgress;
			exporter.UserMessage += OnUserMessage;

			// The limit is passed both to the constructor and to this call.
			await exporter.ExportUserMarksAsync(targetTable, ksTable, limitUserMarks);

			// count becomes 1 after the single exporter run, so the executed event reports 1
			// whatever the number of marks.
			count++;
			exporter.UserMessage -= OnUserMessage;
			exporter.NotifySubProgress -= OnNotifySubProgress;
			exporter.ControlSubProgress -= OnSubProgressControl;
			OnNotifyEntityExecuted(typeof(IUserMarks), targetTable.Name, count);
		}

		#endregion
	}
}
