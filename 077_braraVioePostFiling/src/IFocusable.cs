/*
 * Exposes a record oid and a table, plus a callback and an event tied to whether focusing is
 * possible.
 */
using System;

namespace braraVio.ePost.Filing
{
	public interface IFocusable
	{
		string RecordOid { get; } 
		string FocusTable { get; }
		Func<bool> CanFocusCallback { get; }
		event EventHandler CanFocusChanged;
	}
}
