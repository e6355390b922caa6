/*
 * Copies each persisted variable from the source database's parser into the metadata store and
 * reports progress and entry and entity notifications along the way. Names are checked for
 * duplicates without regard to case, using a dictionary that lives as long as the exporter
 * instance. A duplicate takes its TargetTitle property when it has one; otherwise it gets a
 * numbered name, which is also written back as TargetTitle. Any exception is logged and rethrown
 * wrapped in an ExporterException. Only ExecuteAsync does any work, because Initialize and Execute
 * throw.
 */
#region using

using log4net;

using braraVio.Common.ComponentModel;
using braraVio.Common.Contracts.Messaging;
using braraVio.Common.Diagnostics;
using braraVio.Core.Interop.Extensions;
using braraVio.Core.MetadataExport.Diagnostics;
using braraVio.Interop.DbServer;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Contracts.ComponentModel;
using braraVio.Metadata.Shared;

using Autofac;

using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

#endregion

namespace braraVio.Core.MetadataExport.Controller;

public class PersistedVariablesExporter : ExporterBase2
{
	public PersistedVariablesExporter(string targetConnectionString, Database database) : base(targetConnectionString, database)
	{
	}
	#region overrides

	public override void Initialize()
	{
		throw new NotSupportedException();
	}

	public override int Execute()
	{
		throw new NotSupportedException("Removed - use ExecuteAsync() instead");
	}

	public async Task ExecuteAsync(bool isVerbose)
	{
		_logger.Debug("Executing Exporter on Persisted Variables");
		try
		{
			var count = 0;
			var pVars = OrgDatabase.Parser.PersistVars;
			var total = pVars.Count;
			OnNotifyProgress(0, total);
			OnNotifyEntityExecuting(typeof(IPersistedVariables), null, total);
			foreach (var ksPVar in pVars.Cast<PersistVar>())
			{
				var name = ksPVar.Name;
				var targetTitle = ksPVar.Properties.IsItem(TargetTitleTag)
					? ksPVar.Properties[TargetTitleTag].Value?.ToString()
					: null;

				OnNotifyEntryExecuting(typeof(IPersistedVariable), name);
				//
				// check for duplicates
				//
				if (!_pvDuplicates.ContainsKey(name.ToUpperInvariant()))
				{
					_pvDuplicates.Add(name.ToUpperInvariant(), 0);
				}
				else
				{
					await ComponentFactory.CurrentScope.Resolve<IMessageDispatcher>().PublishAsync(string.Format(Properties.Resources.Warning_DuplicateFound1, name));
					if (!string.IsNullOrEmpty(targetTitle))
					{
						// A TargetTitle that is already stored is used unchanged, and the
						// duplicate counter for the name is not advanced.
						name = targetTitle;
					}
					else
					{
						//
						// variable was not unique - fix name but keep a counter for the next duplicate
						//
						var n = _pvDuplicates[name.ToUpperInvariant()];
						// Each upper-cased name keeps its own counter. For example, "Foo" stores
						// 0, a later "FOO" makes n 1 and becomes "FOO1", and a third "foo" becomes
						// "foo2".
						_pvDuplicates[name.ToUpperInvariant()] = ++n;
						if (name.StartsWith("MRU", StringComparison.OrdinalIgnoreCase))
						{
							// Any name that starts with MRU is collapsed to "MRU" before the
							// counter is appended, so a repeated "MRUList" becomes "MRU1".
							name = "MRU";
						}
						name = $"{name}{n}";
						ksPVar.Properties.Create(TargetTitleTag, name);
					}
				}
				//
				// update the variable
				//
				var id = ksPVar.ObjectId();
				// An existing variable with the same object id is reused and updated. The name is
				// passed only when a new one is built, as positional constructor arguments 0 and
				// 1.
				var v = await MetadataFacade.GetPersistedVariableAsync(id, true) as PersistedVariable ??
					Scope.Resolve<PersistedVariable>(new PositionalParameter(0, id), new PositionalParameter(1, name));
				v.Comment = Properties.Resources.CommentImported;
				v.Expression = ksPVar.ParserRequestExpression();
				v.Options = (PersistVarOptions)ksPVar.Options;
				v.ValueType = (braraVio.Data.Contracts.ComponentModel.PropertyType)ksPVar.Type;
				if (ksPVar.Table != null && Guid.TryParse(ksPVar.Table.Oid, out var tableOid))
				{
					v.TableDescriptorObjectId = tableOid;
				}
				// A value is carried over only for the QueryResult and VariableValue options. Any
				// other option sets the value to null.
				v.Value = v.Options switch
				{
					PersistVarOptions.QueryResult or PersistVarOptions.VariableValue => ksPVar.Value,
					_ => null
				};
				if (ksPVar.Properties is { Count: > 0 })
				{
					// Every source property is copied, including a TargetTitle that was just
					// created for a renamed duplicate.
					foreach (var p in ksPVar.Properties.Cast<Property>())
					{
						v.AddProperty(p.Name, p.Value);
					}
				}
				await MetadataFacade.SaveAsync(v);
				// Progress is counted only after the save completes, so a failure mid-loop leaves
				// the count at the last saved variable.
				OnNotifyProgress(++count, total);
				OnNotifyEntryExecuted(typeof(IPersistedVariable), name, count);
			} // foreach
			OnNotifyEntityExecuted(typeof(IPersistedVariables), null, count);
		}
		catch (Exception ex)
		{
			_logger.Error(ex);
			throw new ExporterException(ex);
		}
	}

	#endregion
	#region fields

	public const string TargetTitleTag = "TargetTitle";
	private static readonly ILog _logger = LoggerExtensions.Logger(typeof(PersistedVariablesExporter));
	private ISharedMetadataFacade _metadataFacade;
	private readonly Dictionary<string, int> _pvDuplicates = new();

	#endregion
	#region properties

	/// <summary>
	/// The facade is resolved once, on first use, with the connection string and user id as typed
	/// constructor arguments. It is then shared by all later reads and saves.
	/// </summary>
	private ISharedMetadataFacade MetadataFacade =>
		_metadataFacade ??= Scope.Resolve<ISharedMetadataFacade>(new TypedParameter(typeof(string), ConnectionString),
			new TypedParameter(typeof(Guid), UserObjectId));

	#endregion
}
