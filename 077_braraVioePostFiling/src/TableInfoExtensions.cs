/*
 * Follows Parent links up to the topmost ancestor; a table without a parent returns itself.
 */
using braraVio.ePost.Filing.Models;

namespace braraVio.ePost.Filing
{
	public static class TableInfoExtensions
	{
		public static TableInfo GetRoot(this TableInfo table)
		{
			var tmp = table;
			while (true)
			{
				if (tmp.Parent == null) return tmp;
				tmp = tmp.Parent;
			}
		}
	}
}
