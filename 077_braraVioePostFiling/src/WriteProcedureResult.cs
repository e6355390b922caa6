/*
 * Warning is an Exception subtype used to carry a message. A new result starts with an empty
 * warning list.
 */
using System;
using System.Collections.Generic;

namespace braraVio.ePost.Filing
{
	public sealed class Warning : Exception
	{
		public Warning(string message) : base(message) { }
	}

	public sealed class WriteProcedureResult
	{
		public WriteProcedureResult()
		{
			Warnings = new List<Warning>();
		}

		public IList<Warning> Warnings { get; set; }
	}
}
