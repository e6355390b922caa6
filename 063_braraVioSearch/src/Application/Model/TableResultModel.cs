/*
 * Adds UI state to a table search result: expansion, load status and sort order. Each property
 * raises a change notification through the inherited OnPropertyChanged, and only when its value
 * actually changes.
 */
using braraVio.Interop.Data;
using braraVio.Search.Model;
using System;
using System.ComponentModel;
using System.Threading;

namespace braraVio.Search.Application.Model
{
	public class TableResultModel : TableResult
	{
		/// <summary>
		/// This is a public delegate field rather than an event, so holders can assign or invoke it
		/// directly. The private OnRecordLoaded raises it with empty args.
		/// </summary>
		public EventHandler RecordLoaded;


		public TableResultModel(string query, TableModel tbl, SQlDataBaseProvider provider, CancellationTokenSource cts) : base(query, tbl, provider, cts)
		{

		}


		private bool _isExpanded;
		/// <summary>
		/// Gets or sets if the result is expanded. WARNING: for UI bindings only
		/// </summary>
		public bool IsExpanded
		{
			get => _isExpanded;
			set
			{
				if (_isExpanded == value) return;
				_isExpanded = value;
				this.OnPropertyChanged("IsExpanded");
			}
		}

		private bool _resultLoaded;
		/// <summary>
		/// Gets if data was successfully loaded
		/// </summary>
		public bool ResultLoaded
		{
			get => _resultLoaded;
			// Only this class can mark the result as loaded.
			private set
			{
				if (value == _resultLoaded) return;
				_resultLoaded = value;
				this.OnPropertyChanged(nameof(ResultLoaded));
			}
		}

		private SortDescription _sortDescription;
		public SortDescription SortDescription
		{
			get => _sortDescription;
			set
			{
				// SortDescription's == compares property name and direction, so an equal new
				// instance raises no notification.
				if (value == _sortDescription) return;
				_sortDescription = value;
				this.OnPropertyChanged(nameof(SortDescription));
			}
		}

		private void OnRecordLoaded()
		{
			this.RecordLoaded?.Invoke(this, EventArgs.Empty);
		}




	}

	 
}
