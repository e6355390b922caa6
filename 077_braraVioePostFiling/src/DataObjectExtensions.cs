/*
 * Pulls IFileable objects out of a WPF DataObject by reading its managed payload as a
 * ReadOnlyCompositeDataType. It returns false with a null result when the payload is of any other
 * type.
 */
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows;
using log4net;
using braraVio.ePost.Contracts;

namespace braraVio.ePost.Filing
{
	/// <summary>
	/// Provides helper extension methods for DataObject instances
	/// </summary>
	static class DataObjectExtensions
	{
		static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		public static bool TryGetExportableObjects(this DataObject dataObject, out IEnumerable<IFileable> exportables)
		{
			var data = dataObject.GetManagedDataObject() as ReadOnlyCompositeDataType;
			if (data == null) { exportables = null; return false; }

			// Individual fileable items are looked up first. Only when that finds none does the
			// method look for a single enumerable of them, so an empty first result falls through
			// to the second lookup.
			exportables = data.FindDataObjects<IFileable>();
			if (exportables != null && exportables.Any()) return true;

		  exportables = data.FindDataObject<IEnumerable<IFileable>>();
			return exportables != null && exportables.Any();

		}
	}
}
