/*
 * Holds one page of a paged listing: entry and page counts, the current page, the CurrentIndex
 * string, the table name and the entries themselves. The producer sets each of these.
 */
using System.Collections.Generic;
using braraVio.OrgDataFacade.Public.ComponentModel;

namespace braraVio.OrgDataFacade.ComponentModel
{
	public class ChangeIndexResult<T> : IChangeIndexResult<T>
	{
		#region Implementation of IChangeIndexResult<out T>

		public int CountEntries { get; set; } = 0;

		public int CountPages { get; set; } = 0;

		public string CurrentIndex { get; set; } = null;

		public int CurrentPage { get; set; } = 0;

		public IEnumerable<T> List { get; set; } = null;

		public string TableName { get; set; }

		#endregion //Implementation of IChangeIndexResult<out T>
	}
}
