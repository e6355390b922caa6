/*
 * Data collection that exposes its owner; because TOwner is declared out, a collection with a
 * derived owner converts to one typed with a base owner.
 */
using braraVio.Data.Contracts.Collections;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Metadata.Public.Model
{
	public interface IOwnedCollection<out TOwner, TElement>
		: IDataCollection<TElement>
		where TOwner : class, IDataEntityBase
		where TElement : class, IDataEntityBase
	{
		TOwner Owner { get; }
	}
}
