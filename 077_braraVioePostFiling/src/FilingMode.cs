/*
 * Filing modes with explicit values zero to three, where None is zero and so is the enum default.
 */
namespace braraVio.ePost.Filing
{
	public enum FilingMode
	{
		None = 0,
		Search = 1,
		Direct = 2,
		Directer = 3,
	}
}
