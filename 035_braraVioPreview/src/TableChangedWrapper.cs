using System;
using System.Runtime.InteropServices;

using Table = braraVio.Interop.DbServer.Table;
using OrgDbTableChangedEnum = braraVio.Interop.DbServer.OrgDbTableChangedEnum;

namespace braraVio.Preview
{
	[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1001:TypesThatOwnDisposableFieldsShouldBeDisposable")]
	public sealed partial class TableChangedWrapper : IDisposable
	{
		/// <summary>
		/// Indicates whether the object has already been disposed. 
		/// </summary>
		private bool _disposed;


		/// <summary>
		/// the current table item
		/// </summary>
		private Table _table;

		public string TableName
		{
			get
			{
				if (_table == null)
					return string.Empty;

				return _table.Name;
			}
		}

		public string DisplayName
		{
			get
			{
				if (_table == null)
					return string.Empty;

				return _table.get_DisplayName();
			}
		}

		public Table Model
		{
			get { return _table; }
		}

		/// <summary>
		/// Returns the Record Oid for this record.
		/// </summary>
		public string RecordOID
		{
			// Unlike the other properties this one has no null check and throws once the table is
			// released.
			get { return _table.RecordOid; }
		}

		#region Dispose-Funktionalität

		/// <summary>
		/// Calls <see cref="Dispose(bool)"/> inklusive Argument.
		/// </summary>
		public void Dispose()
		{
			Dispose(disposing: true);
		}

		/// <summary>
		/// Occurs, when a table changed.
		/// </summary>
		public event EventHandler RecordChanged;

		/// <summary>
		/// Raised before the COM table is released so listeners can still read from it.
		/// </summary>
		public event EventHandler Disposing;

		private void NotifyDisposing()
		{
			var handler = Disposing;

			if (handler != null)
				handler(this, EventArgs.Empty);
		}

		/// <summary>
		/// Notifies the Client that a WorkAreaTableItem has been changed.
		/// </summary>
		private void NotifyRecordChanged(EventArgs e)
		{
			var recordChanged = RecordChanged;
			if (recordChanged != null)
				recordChanged(this, e);
		}

		/// <summary>
		/// Forwards table changes as RecordChanged; an added record is signalled with null event
		/// args, any other change with EventArgs.Empty.
		/// </summary>
		private void OnTableChanged(OrgDbTableChangedEnum changeType)
		{
			// After disposal the table is null and changes are ignored.
			if (Model == null)
				return;

			// Wenn die Datenbank transaktiert, können wir nach den Änderungen
			// gar nicht suchen, da Record DISPLAY-NAME, ... noch nicht existieren.
			if(Model.Parent.Parent.get_Transacting())
				return;

			if (changeType.HasFlag(OrgDbTableChangedEnum.orgDbRecordAdd))
			{
				NotifyRecordChanged(null);
			}
			else
			{
				NotifyRecordChanged(EventArgs.Empty);
			}
		}

        /// <summary>
        /// Performs uninitialization of the <see cref="TableChanged"/> instance 
        /// that is associated with <see cref="_table"/> object. 
        /// </summary>
        private void Dispose(bool disposing)
        {
            if (!_disposed)
            {
                if (disposing)
                {
                    NotifyDisposing();
                }

                // Called before the COM object is released.
                Sleep();

                // Releasing here drops the runtime wrapper's reference to the table at once
                // instead of waiting for finalisation.
                if (Marshal.IsComObject(_table))
                    Marshal.ReleaseComObject(_table);

                _table = null;
            }

            // Set even on repeated calls, so Disposing is raised at most once.
            _disposed = true;
        }

        #endregion
    }
}
