/*
 * Exports the sum expressions of one source table per ExecuteAsync call, driving a sub-progress
 * indicator that is initialized before the loop and set to opaque afterwards. Titles are checked
 * for duplicates without regard to case, using an instance dictionary that is never cleared. A
 * title already seen for an earlier table therefore also counts as a duplicate. A renamed
 * expression raises a user warning and gets TargetTitle written into its source properties. After
 * each save, the new object id is stored in TargetObjectId. Failures are logged with the title and
 * rethrown unchanged.
 */
#region using

using log4net;

using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Common.Interop;
using braraVio.Core.Interop.Extensions;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Interop.DbServer;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Shared;

using Autofac;

using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

using SumExpression = braraVio.Interop.DbServer.SumExpression;

#endregion

namespace braraVio.Core.MetadataExport.Controller;

public class SumExpressionsExporter : ExporterBase2
{
	public SumExpressionsExporter(string targetConnectionString, Database database) : base(targetConnectionString, database)
	{
	}
	public override int Execute() => throw new NotSupportedException(); // added async version


	public async Task<int> ExecuteAsync(ITableDetails targetTable, Table ksTable)
	{
		OnNotifyEntityExecuting(typeof(ISumExpressions), targetTable.Name, ksTable.SumExpressions.Count);
		var count = 0;
		var total = ksTable.SumExpressions.Count;
		OnSubProgressControl(Common.Contracts.ComponentModel.ProgressControlAction.Initialize, 
							Properties.Resources.Header_SumExpressions, total);
		foreach (var ksExpression in ksTable.SumExpressions.Cast<SumExpression>())
		{
			//
			// check for duplicates
			//
			var title = ksExpression.Title;
			if (!_umexDuplicates.ContainsKey(title.ToUpperInvariant()))
			{
				_umexDuplicates.Add(title.ToUpperInvariant(), 0);
			}
			else
			{
				var str = title;
				// The per-title counter advances on each repeat. For example, "Total" stores 0, a
				// later "TOTAL" becomes "TOTAL1", and a third becomes "TOTAL2".
				var i = _umexDuplicates[title.ToUpperInvariant()];
				_umexDuplicates[title.ToUpperInvariant()] = ++i;
				// Titles that start with MRU take their number from one shared counter instead.
				// Repeats of "MRUa" and then "MRUb" therefore become "MRU1" and "MRU2" rather than
				// both becoming "MRU1".
				if (title.StartsWith("MRU", StringComparison.OrdinalIgnoreCase))
				{
					title = "MRU";
					i = ++_mruDuplicateCount;
				}
				title = $"{title}{i}";
				OnUserMessage(
					string.Format(Properties.Resources.Warning_DuplicateFound3, targetTable.Name, str, title),
					UserMessageSeverity.Warning);
				//
				// need a target title for the export processor to find properties
				//
				SetTargetTitleProperty(ksExpression, title);
			}

			// The expression is exported under its possibly renamed title.
			await ExportSumExpressionAsync(targetTable, ksExpression, title);
			OnNotifySubProgress(++count, total);
			ksExpression.ReleaseIfComObject();
		}
		OnSubProgressControl(Common.Contracts.ComponentModel.ProgressControlAction.Opaque,
							Properties.Resources.Header_SumExpressions, total);
		OnNotifyEntityExecuted(typeof(ISumExpressions), targetTable.Name, count);
		return count;
	}

	public async Task ExportSumExpressionAsync(ITableDetails targetTable, SumExpression ksExpression, string title)
	{
		OnNotifyEntryExecuting(typeof(IUserMarkExpression), title);
		try
		{
			// A new metadata sum expression is built on every call, linked to the target table,
			// with no lookup of an existing one.
			var n = new Metadata.Shared.SumExpression
			{
				ConditionExpression = ksExpression.ConditionExpression(),
				Expression = ksExpression.SumExpression(),
				GroupByExpression = ksExpression.GroupByExpression(),
				Name = title,
				Options = (SumExpressionOption)ksExpression.Options,
				StaticTitle = ksExpression.StaticTitle,
				TitleExpression = ksExpression.TitleExpression(),
				Table = targetTable
			};
			ParseProperties(n, ksExpression.Properties.OfType<Property>());
			// Translations are exported through the same facade before the expression itself is
			// saved.
			await ExportTranslationsAsync(n, MetadataFacade);
			await MetadataFacade.SaveAsync(n);
			// The object id is written back only after a successful save, as a string without
			// braces.
			SetTargetObjectIdProperty(ksExpression, n.ObjectId.ToStringWithoutBraces());
		}
		catch (Exception ex)
		{
			_logger.Error(ex, $"FAILED processing the SumExpression '{title}'");
			// A plain rethrow keeps the original stack. OnNotifyEntryExecuted is skipped for the
			// failed entry.
			throw;
		}
		OnNotifyEntryExecuted(typeof(IUserMarkExpression), title);
	}
	
	/// <summary>
	/// Initialize does nothing here, so calling it before ExecuteAsync is harmless.
	/// </summary>
	public override void Initialize()
	{
		
	}

	#region fields

	private static readonly ILog _logger = LoggerExtensions.Logger(typeof(SumExpressionsExporter));
	private ISharedMetadataFacade _metadataFacade;
	private readonly Dictionary<string, int> _umexDuplicates = new ();
	private int _mruDuplicateCount;

	#endregion

	#region properties

	/// <summary>
	/// The facade is resolved once, on first use, and then reused for translations and saves on
	/// every later table.
	/// </summary>
	private ISharedMetadataFacade MetadataFacade =>
		_metadataFacade ??= Scope.Resolve<ISharedMetadataFacade>(new TypedParameter(typeof(string), ConnectionString),
			new TypedParameter(typeof(Guid), UserObjectId));

	#endregion

	/// <summary>
	/// Overwrites the TargetObjectId property if it exists and creates it otherwise, so the
	/// property never appears twice.
	/// </summary>
	private static void SetTargetObjectIdProperty(SumExpression ksExpression, string objectId)
	{
		if (ksExpression.Properties.IsItem("TargetObjectId"))
		{
			ksExpression.Properties["TargetObjectId"].Value = objectId;
		}
		else
		{
			ksExpression.Properties.Create("TargetObjectId", objectId);
		}
	}

	/// <summary>
	/// Follows the same create-or-overwrite rule for TargetTitle. The key matches the
	/// TargetTitleTag constant of the persisted-variable exporter.
	/// </summary>
	private static void SetTargetTitleProperty(SumExpression ksExpression, string title)
	{
		if (ksExpression.Properties.IsItem("TargetTitle"))
		{
			ksExpression.Properties["TargetTitle"].Value = title;
		}
		else
		{
			ksExpression.Properties.Create("TargetTitle", title);
		}
	}
}
