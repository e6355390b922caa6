/*
 * Drives the last step of a selection chain: it gathers the fileable elements selected in its
 * selection sources, finds the intersection-table record linked to the master record on a
 * background database session, and passes the resulting blueprint and one observer per element to
 * the filing service. The constructor links the instance in as Next of its predecessor step.
 * OnCreated must run after SelectionSources is assigned, so that selection changes refresh the
 * filing command. After filing, the instance marks itself completed and walks back along the chain
 * to let an earlier step continue. A second entry point runs a synchronisation through the same
 * service and reports the outcome in StateDescription.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;
using System.Windows.Media.Animation;
using log4net;
using braraVio.ePost.Auxiliary.Helpers;
using braraVio.ePost.Auxiliary.Services;
using braraVio.ePost.Contracts;
using braraVio.ePost.Filing.Commands;
using braraVio.ePost.Filing.Models;
using braraVio.ePost.Filing.Services;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.Contracts.Factories;
using braraVio.Outlook.Synchronisation.Contracts.Gateways.Selections;
using braraVio.Outlook.Synchronisation.Services;

namespace braraVio.ePost.Filing.Contexts
{
	public sealed class FilingFinalizer : SelectionStep
	{
		#region Felder

		private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
		private readonly TableInfo _table;
		private readonly RecordInfo _masterRecord;
		private Boolean _canArchive;
		private String _stateDescription;

		#endregion
		#region Konstruktoren

		/// <summary>
		/// Links this step into the chain both ways, so predecessor must not be null; the filing
		/// command is enabled only while HasSelection is true and receives its parameter in
		/// OnFiling.
		/// </summary>
		public FilingFinalizer(SelectionStep predecessor, RecordInfo masterRecord, TableInfo table)
		{
			_table = table;
			_masterRecord = masterRecord;
			Observers = new ObservableCollection<IFilingObserver>();

			FilingCommand = new RelayCommand
			{
				CanExecuteCallback = x => HasSelection,
				ExecuteCallback = OnFiling,
			};

			Previous = predecessor;
			Previous.Next = this;

			// The field defaults to false, so this assignment goes through the setter and raises a
			// change notification.
			CanArchive = true;
		}

		/// <summary>
		/// Leaves the table, master record, Observers and FilingCommand null, so ArchiveAsync and
		/// Dispose rely on the other constructor having been used.
		/// </summary>
		public FilingFinalizer()
		{
		}


		#endregion

		/// <summary>
		/// Subscribes to every selection source; an exception during subscription is logged and not
		/// rethrown.
		/// </summary>
		public void OnCreated()
		{
			try
			{
				SelectionSources.ForEach(x => x.SelectionChanged += OnSelectionSourceSelectionChanged);
			}
			catch (Exception e)
			{
				Log.Error(e.Message, e);
			}
		}

		public IEnumerable<IElementSelectionSource> SelectionSources { get; set; }
		public FilingService ArchivingService { get; set; }
		public IDispatcherService DispatcherService { get; set; }
		public StructuredTableProvider StructuredTableProvider { get; set; }
		public ISessionProvider SessionProvider { get; set; }
		public ObservableCollection<IFilingObserver> Observers { get; set; }
		public RelayCommand FilingCommand { get; set; }
		public RelayCommand SynchronizationProcCommand { get; set; }

		public String StateDescription
		{
			get { return _stateDescription; }
			set
			{
				// An unchanged value returns early, so bindings get no notification for repeated
				// text.
				if (_stateDescription == value)
				{
					return;
				}

				_stateDescription = value;
				OnPropertyChanged(() => StateDescription);
			}
		}

		public Boolean IsCompleted { get; set; }

		public Boolean CanArchive
		{
			get	{ return _canArchive;	}
			set
			{
				if (_canArchive == value)
				{
					return;
				}

				_canArchive = value;
				OnPropertyChanged(() => CanArchive);
			}
		}

		/// <summary>
		/// Gets the record info about the master record
		/// </summary>
		public RecordInfo MasterRecord
		{
			get { return _masterRecord; }
		}


		public Boolean HasSelection
		{
			get
			{
				// Null sources give false; otherwise the result is true if any source has at least
				// one IFileable among its selected elements, e.g. two sources where only the
				// second holds one fileable gives true.
				var result = SelectionSources != null;
				if (!result)
					return result;

				var hasSelection = SelectionSources.Any(x => x.SelectedElements.OfType<IFileable>().Any());
				return result && hasSelection;
			}
		}

		public ISyncingFactory SyncingFactory { get; set; }


		/// <summary>
		/// Disposes every observer and unsubscribes from each source, so no handler keeps this step
		/// alive; any failure is logged.
		/// </summary>
		protected override void Dispose(Boolean disposing)
		{
			base.Dispose(disposing);
			try
			{
				var collection = Observers;
				if (collection != null)
				{
					collection.ForEach(x => x.Dispose());
				}

				if (SelectionSources != null)
				{
					SelectionSources.ForEach(x => x.SelectionChanged -= OnSelectionSourceSelectionChanged);
				}
			}
			catch (Exception e)
			{
				Log.Error(e.Message, e);
			}
		}

		private void OnSelectionSourceSelectionChanged(Object sender, EventArgs e)
		{
			// Makes the command query HasSelection again, so the view enables or disables it as
			// selections change.
			FilingCommand.RaiseCanExecuteChanged();
		}

		/// <summary>
		/// The command parameter may be a Storyboard, which is started before filing; exceptions
		/// are logged here because an async void handler has no caller to pass them to.
		/// </summary>
		private async void OnFiling(Object obj)
		{
			try
			{
				var storyboard = obj as Storyboard;
				if (storyboard != null)
				{
					storyboard.Begin();
				}

				await ArchiveAsync();
			}
			catch (Exception ex)
			{
				Log.Error(ex.Message, ex);
			}
		}

		private async Task ArchiveAsync()
		{
			// Property and collection changes below happen after awaits, which resume on the
			// captured dispatcher context.
			DispatcherService.AssertDispatcherThread();

			CanArchive = false;
			try
			{
				// Without a master RecordOid no database work happens and the message asks the
				// user to create the missing record.
				if (!String.IsNullOrEmpty(_masterRecord.RecordOid))
				{
					var sources = SelectionSources;
					// Elements come from every source in order; one selected in two sources is
					// filed twice.
					var archivables = sources.SelectMany(x => x.SelectedElements.OfType<IFileable>()).ToArray();

					// Observers are added to the bound collection only after the intersection
					// lookup succeeds, so a failed lookup shows none.
					var observers = archivables.Select(x => new FilingObserver(x)).ToArray();
					var blueprint = new Blueprint {Table = _table};

					Log.Debug("Querying table structure for intersections.");

					// The intersection lookup and COM table access run off the UI thread on the
					// background session.
					await Task.Run(() =>
					{
						TableInfo tableInfo;
						var hasIntersection = StructuredTableProvider.TryFindIntersection(_masterRecord.TableName, out tableInfo);

						if (hasIntersection)
						{
							using (var releasePool = new ComReleasePool())
							{
								var database = SessionProvider.BackgroundSession;
								var tables = releasePool.Infuse(database.Tables);
								Log.DebugFormat("Table: {0}", _masterRecord.TableName);
								var table = releasePool.Infuse(tables[_masterRecord.TableName]);
								// The master table is positioned on the record before the
								// intersection table's RecordOid is read into the blueprint.
								table.FindOid(_masterRecord.RecordOid);
								Log.DebugFormat("RecordOid (Master): {0}", _masterRecord.RecordOid);
								var intersectionTable = releasePool.Infuse(tables[tableInfo.Name]);
								Log.DebugFormat("Intersection: {0}", tableInfo.Name);
								blueprint.RecordOid = intersectionTable.RecordOid;
								Log.DebugFormat("RecordOid (Intersection): {0}", intersectionTable.RecordOid);
							}
						}
						else
						{
							// Ends up in the catch below, so its message appears in
							// StateDescription.
							throw new InvalidOperationException(String.Format("No intersection found between table {0} and a import table.", _masterRecord.TableName));
						}

					});

					Observers.AddRange(observers);

					Log.DebugFormat("Filing {0} items.", observers.Length);
					await ArchivingService.OrgSynchronizationProc(blueprint, observers, SyncingFactory);
					StateDescription = "Speichervorgang abgeschlossen.";
				}
				else
				{
					StateDescription = "In der Tabelle: '" + _masterRecord.TableName + "' existiert kein Datensatz. Bitte legen Sie eine(n) " + _masterRecord.ItemName + " an.";
				}
			}
			catch (Exception ex)
			{
				StateDescription = ex.Message;
				Log.Error(ex.Message, ex);
			}
			finally
			{
				// Set on success, on a missing master record and on failure alike; this auto
				// property raises no change notification.
				IsCompleted = true;
			}

			Log.Debug("Attaching next processor.");
			try
			{
				// Runs even when filing failed; its exceptions are only logged.
				Continue();
			}
			catch (Exception ex)
			{
				Log.Error(ex.Message);
			}
		}

		/// <summary>
		/// Walks back through Previous links: each TableSelectionStep met is finalized and the walk
		/// goes on, while the first RecordSelectionStep gets SynthesizeArchivingProcessor(true) and
		/// ends it. For Table → Record → this, only Record is called; for Table → this, Table is
		/// finalized and the walk stops at the chain's head.
		/// </summary>
		private void Continue()
		{
			var predecessor = this as SelectionStep;
			while (true)
			{
				if (predecessor.Previous == null)
				{
					return;
				}

				predecessor = predecessor.Previous;

				var step = predecessor as RecordSelectionStep;
				if (step != null)
				{
					step.SynthesizeArchivingProcessor(true);
					return;
				}
				
				var tableStep = predecessor as TableSelectionStep;
				if (tableStep != null)
				{
					tableStep.FinalizeSelection();
				}
			}
		}

		/// <summary>
		/// Logs cancellations as warnings and other failures as errors, then rethrows both to the
		/// caller.
		/// </summary>
		public async Task OnOlSynchronizationProc(ISyncingFactory syncingFactory, ISyncable syncable)
		{
			try
			{
				await OlSynchronizationProcAsync(syncingFactory, syncable);
			}
			catch (OperationCanceledException oce)
			{
				Log.Warn(oce.Message);
				throw;
			}
			catch (Exception ex)
			{
				Log.Error(ex.Message, ex);
				throw;
			}
		}

        private async Task OlSynchronizationProcAsync(ISyncingFactory syncingFactory, ISyncable syncable)
		{
			var notifyIconPresenter = syncingFactory.Instantiate<braraVio.Outlook.Synchronisation.Contracts.UIInfrastructure.ViewModels.NotificationArea.INotifyIconPresenter>();
			DispatcherService.AssertDispatcherThread();


			try
			{
				await ArchivingService.OlSynchronizationProc(syncingFactory, syncable);
				StateDescription = "Speichervorgang abgeschlossen.";
			}
			catch (OperationCanceledException oce)
			{
				// The message comes from the inner exception of the presenter's task; if that task
				// has no exception, both the description and the new exception's message are null.
				StateDescription = notifyIconPresenter.TaskCompletionSource.Task.Exception?.InnerException?.Message;
				Log.Warn(oce.Message);
				throw new OperationCanceledException(notifyIconPresenter.TaskCompletionSource.Task.Exception?.InnerException?.Message, notifyIconPresenter.TaskCompletionSource.Task.Exception?.InnerException);
			}
			catch (Exception ex)
			{
				StateDescription = ex.Message;
				Log.Error(ex.Message, ex);
			}
		}
	}
}
