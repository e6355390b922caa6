/*
 * Base model node with a settable ObjectId and a read-only link to its Parent node.
 */
#region Using Directives

using System;

#endregion // Using Directives

namespace braraVio.Data.Contracts.Entity
{
	#region IDataModelBase

	public interface IDataModelBase
	{
		Guid ObjectId { get; set; }

		IDataModelBase Parent { get; }
	}

	#endregion // IDataModelBase
}
