/*
 * Clones a stack and keeps its order. Each Stack constructor pushes in enumeration order, which
 * reverses the stack, so two passes restore the original top-to-bottom order.
 */
using System.Collections;
using System.Collections.Generic;

namespace braraVio.ePost.Filing
{
	public static class StackExtensions
	{
		public static Stack<T> Clone<T>(this Stack<T> stack)
		{
			return new Stack<T>(new Stack<T>(stack));
		}
	}
}
