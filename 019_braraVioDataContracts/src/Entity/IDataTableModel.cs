/*
 * Model node that points to a table descriptor by id and holds a settable sequence of field
 * models.
 */
#region Using Directives

using System;
using System.Collections.Generic;

#endregion // Using Directives

namespace braraVio.Data.Contracts.Entity
{
	#region IDataTableModel

	public interface IDataTableModel : IDataModelBase
	{
		Guid TableDescriptorObjectId { get; set; }

		IEnumerable<IDataFieldModel> Fields { get; set; }
	}

	#endregion // IDataTableModel
}
