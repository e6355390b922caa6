/*
 * Two cursor positions, Parent and Direct, with implicit values zero and one.
 */
namespace braraVio.ePost.Filing
{
	public enum CursorPosition
	{
		Parent,
		Direct,
	}
}
