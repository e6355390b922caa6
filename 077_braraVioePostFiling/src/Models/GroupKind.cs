/*
 * Three group kinds, where Default is zero and so is the value of an unset GroupKind.
 */
namespace braraVio.ePost.Filing.Models
{
	public enum GroupKind
	{
		Default,
		Selection,
        Search,
	}
}
