/*
 * Full-text index record for a document, with creator, timestamps, Length and Version. The
 * modification fields are nullable, and changes are announced through PropertyChanged.
 */
#region Using Directives

using System;
using System.ComponentModel;

#endregion // Using Directives

namespace braraVio.Data.Contracts.Entity
{
	#region IDocumentIndex

	public interface IDocumentIndex : INotifyPropertyChanged
	{
		Guid CreatedBy { get; set; }

		DateTime CreatedOn { get; set; }

		Guid DocumentObjectId { get; set; }

		string FullTextIndex { get; set; }

		int Length { get; set; }

		Guid? ModifiedBy { get; set; }

		DateTime? ModifiedOn { get; set; }

		int Version { get; set; }
	}

	#endregion // IDocumentIndex
}
