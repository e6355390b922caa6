using Table = braraVio.Interop.DbServer.Table;

namespace braraVio.Preview
{
	public sealed partial class TableChangedWrapper
	{
		/// <summary>
		/// Wraps the table and follows its changes (OnTableChanged) until the wrapper sleeps or is
		/// disposed.
		/// </summary>
		public TableChangedWrapper(Table table)
		{
			_table = table;
			_table.Changed += OnTableChanged;
		}

		/// <summary>
		/// Stops following the table's changes.
		/// </summary>
		public void Sleep()
		{
			if (_table != null)
				_table.Changed -= OnTableChanged;
		}
	}
}
