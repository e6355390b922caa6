/*
 * Runs an action on each element of a sequence in enumeration order. The non-generic overload
 * accepts an untyped IEnumerable and passes each element as object.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Controls;


namespace braraVio.ePost.Filing
{
	static class EnumerationExtensions
	{
		public static void ForEach<T>(this IEnumerable<T> list, Action<T> action)
		{
			foreach (T element in list)
			{
				action.Invoke(element);
			}
		}

		public static void ForEach(this IEnumerable list, Action<object> action)
		{
			foreach (object element in list)
			{
				action.Invoke(element);
			}
		}
	}
}
