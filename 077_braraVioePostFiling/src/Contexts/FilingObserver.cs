using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Reflection;
using System.Windows.Media;
using log4net;
using braraVio.ePost.Auxiliary.Helpers;
using braraVio.ePost.Contracts;
using braraVio.ePost.Filing.Commands;

namespace braraVio.ePost.Filing.Contexts
{
	/// <summary>
	/// Info column in finalize step .. shows result and state of the archiving process
	/// </summary>
	public sealed class FilingObserver: NotificationObject, IFilingObserver, IDisposable, IFocusable
	{
		#region Felder

		private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
		/// <summary>
		/// The item being filed; text and image are passed straight through from it.
		/// </summary>
		private readonly IFileable _archivable;
		private readonly ObservableCollection<ErrorContext> _errors;
		private ArchivingState _state;
		#endregion
		#region Konstruktoren

		public FilingObserver(IFileable archivable)
		{
			_archivable = archivable;
			// The command holds a reference back to this observer and is detached in Dispose.
			FocusRecordCommand = new FocusRecordCommand(this);
			_errors = new ObservableCollection<ErrorContext>();
		}

		#endregion
		#region Eigenschaften

		/// <summary>
		/// Destination table filed archivable and receives the record oid
		/// </summary>
		public String DestinationTable { get; private set; }

		/// <summary>
		/// Gets the text of the node .. eg "[Filedate] - [Filepath]
		/// </summary>
		public String Text
		{
			get { return _archivable.Text; }
		}

		public FocusRecordCommand FocusRecordCommand { get; private set; }

		/// <summary>
		/// Gets the image of the item .. usually the graphic of the file itself
		/// </summary>
		public ImageSource Image
		{
			get { return _archivable.Image; }
		}

		public IFileable Fileable
		{
			get { return _archivable; }
		}

		/// <summary>
		/// A list of warnings if errors occured during the process
		/// </summary>
		public ObservableCollection<ErrorContext> Errors
		{
			get { return _errors; }
		}

		/// <summary>
		/// State of this archivable item .. eg. "in queue", "archiving", "partially or fully archived, "failed" 
		/// </summary>
		public ArchivingState State
		{
			get { return _state; }
			set
			{
				// Raises the change notification only on a real change.
				if (_state == value)
				{
					return;
				}

				_state = value;
				OnPropertyChanged(() => State);
			}
		}

		/// <summary>
		/// Notifies this instance about the current state
		/// </summary>
		/// <param name="args"></param>
		public void Notify(ArchivingStateChangedArgs args)
		{
			// Each notification replaces the whole error list instead of appending to it.
			State = args.State;
			Errors.Clear();
			Errors.AddRange(args.ErrorsAndWarnings.Select(x => new ErrorContext(x)));

			// Destination and record id are only taken on success, so after a failure they keep
			// whatever an earlier success set, or null.
			if (State == ArchivingState.Completed || State == ArchivingState.CompletedWithWarnings)
			{
				DestinationTable = args.DestinationTable;
				RecordOid = args.AssignedRecordOid;
			}

			// Raised on every notification, since focusability follows the state set above.
			OnCanFocusChanged();
		}

		/// <summary>
		/// Indicates whether this instance has been archived successfully
		/// </summary>
		public Boolean IsFiledSuccessfully
		{
			get
			{
				return State == ArchivingState.Completed ||
				       State == ArchivingState.CompletedWithWarnings;
			}
		}

		public String RecordOid { get; private set; }

		/// <summary>
		/// A new delegate is returned on each read; it reads State when invoked, not when fetched.
		/// </summary>
		public Func<Boolean> CanFocusCallback
		{
			get
			{
				return
					new Func<bool>(() => State == ArchivingState.CompletedWithWarnings || State == ArchivingState.Completed);
			}
		}

		public event EventHandler CanFocusChanged;
		public void OnCanFocusChanged()
		{
			var handler = CanFocusChanged;
			if (handler != null)
			{
				handler(this, EventArgs.Empty);
			}
		}

		public string FocusTable
		{
			get { return this.DestinationTable; }
		}

		#endregion
		#region Verwaltungsmethoden

		public void Dispose()
		{
			var focusRecordCommand = FocusRecordCommand;
			if (focusRecordCommand != null)
				focusRecordCommand.Detach();
		} 

		#endregion
	}
}
