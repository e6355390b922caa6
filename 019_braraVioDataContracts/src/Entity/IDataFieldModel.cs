/*
 * A model node that holds one untyped, settable Value.
 */
#region Using Directives

#endregion // Using Directives

namespace braraVio.Data.Contracts.Entity
{
	#region IDataFieldModel

	public interface IDataFieldModel : IDataModelBase
	{
		object Value { get; set; }
	}

	#endregion // IDataFieldModel
}
