/*
 * Key-based lookup contract: RespondsTo tests a key, and Query returns an object for a key,
 * optionally at an index.
 */
namespace braraVio.ePost.Filing
{
	public interface IQueryable
	{
		void BeginQuery();
		bool RespondsTo(string key);
		object Query(string key);
		object Query(string key, int index);
		void EndQuery();
	}
}
