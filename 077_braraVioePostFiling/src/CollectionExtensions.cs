/*
 * Adds each element of the source sequence to the target, one Add call at a time.
 */
using System.Collections.Generic;

namespace braraVio.ePost.Filing
{
	static class CollectionExtensions
	{
		public static void AddRange<T>(this ICollection<T> target, IEnumerable<T> source)
		{
			foreach (var element in source)
			{
				target.Add(element);
			}
		}
	}
}
