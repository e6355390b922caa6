using System;

namespace braraVio.Preview
{
	/// <summary>
	/// A preview handler for an extension: a handler type of this program, or the class id of a
	/// handler that the shell has registered for it.
	/// </summary>
	public sealed class PreviewHandlerInfo
	{
		public string Name { get; set; }

		public Type Type { get; set; }

		public Guid Guid { get; set; }
	}
}
