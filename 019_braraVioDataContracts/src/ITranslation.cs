/*
 * One culture's translated Value for the object given by ReferenceObjectId. It has a creator,
 * nullable modification fields, an IsModified flag and property change notification.
 */
#region Using Directives

using System;
using System.ComponentModel;

#endregion // Using Directives

namespace braraVio.Data.Contracts
{
	#region ITranslation

	public interface ITranslation : INotifyPropertyChanged
	{
		Guid CreatedBy
		{ get; }
		DateTime CreatedOn
		{ get; }

		string Culture
		{ get; set; }

		bool IsModified
		{ get; }

		string IsoLanguage
		{ get; set; }

		string LegacyIdentifier
		{ get; set; }

		Guid? ModifiedBy
		{ get; set; }

		DateTime? ModifiedOn
		{ get; set; }

		Guid ReferenceObjectId
		{ get; set; }

		int UniqueId
		{ get; set; }

		string Value
		{ get; set; }
	}

	#endregion // ITranslation
}
