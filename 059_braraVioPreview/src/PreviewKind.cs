namespace braraVio.Preview
{
	/// <summary>
	/// How a document reaches its handler: as a stream (Unknown, which every handler of this program
	/// takes), as a local file, or as a shell item for a handler registered with the shell.
	/// </summary>
	public enum PreviewKind
	{
		Unknown,
		File,
		Item
	}
}
