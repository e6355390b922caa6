namespace braraVio.Preview
{
	using System;

	/// <summary>
	/// Names a preview handler and the file extensions it is registered for with the shell.
	/// </summary>
	[AttributeUsage(AttributeTargets.Class, Inherited = false)]
	public sealed class PreviewHandlerAttribute : Attribute
	{
		public string Name { get; set; }

		public string Extensions { get; set; }

		public string AppId { get; set; }
	}
}
