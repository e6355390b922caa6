/*
 * Bundles a cursor position, a record oid and a table description into one value.
 */
using braraVio.ePost.Filing.Models;

namespace braraVio.ePost.Filing
{
	public sealed class Blueprint
	{
		public CursorPosition Position { get; set; }

		public string RecordOid { get; set; }

		public TableInfo Table { get; set; }
	}
}
