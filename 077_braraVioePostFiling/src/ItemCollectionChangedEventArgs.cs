/*
 * Event arguments recording which collection change operation happened. The operation is fixed at
 * construction.
 */
using System;

namespace braraVio.ePost.Filing
{
	public sealed class ItemCollectionChangedEventArgs : EventArgs
	{
		public ItemCollectionChangedEventArgs(CollectionChangeOperation operation)
		{
			Operation = operation;
		}

		public CollectionChangeOperation Operation { get; private set; }
	}
}
