using System.Collections.Generic;

namespace braraVio.OrgDataFacade.Public.Model {
  /// <summary>
  /// Implemented by records that carry attached documents.
  /// </summary>
  public interface IOrgDataWithDocuments
  {
    #region Properties
    /// <summary>
    /// Gets the documents. 
    /// </summary>
    /// <value>
    /// The documents.
    /// </value>
    IEnumerable<IOrgDataDocumentInfo> Documents {
      // Read-only enumeration; documents are not added through this interface.
      get;
    }
    #endregion Properties
  }

}
