/*
 * Adds byte Content, the OriginalName and a settable Url to document info.
 */
#region Using Directives


#endregion // Using Directives

namespace braraVio.Data.Contracts.Entity
{
	#region IDocument

	public interface IDocument: IDocumentInfo
	{
		byte[] Content
		{ get; set; }

		string OriginalName
		{ get; }

		string Url
		{ get; set; }
	}

	#endregion // IDocument
}
