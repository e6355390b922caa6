/*
 * Contract for checking whether a search is allowed, searching a set of fileables, and filing one
 * fileable asynchronously against a table.
 */
using System.Collections.Generic;
using System.Threading.Tasks;
using braraVio.Interop.Data;

namespace braraVio.ePost.Filing
{
	public interface IFilingManager
    {
        bool CanSearch { get; }
		void Search(IEnumerable<IFileable> fileables);
		Task FileWriteAsync(IFileable fileable, string table, string recordOid);
		/// <summary>
		/// Takes a master record oid, whereas FileWriteAsync takes the oid of the record itself.
		/// </summary>
		Task FileInsertAsync(IFileable filable, string table, string masterRecordOid);
	}
}
