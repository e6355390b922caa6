/*
 * Reports a data operation outcome as a success flag, a list of errors and a settable untyped
 * result.
 */
using System.Collections.Generic;

namespace braraVio.OrgDataFacade.Public.ComponentModel {
  public interface IDataOperationResult {
    #region Properties

    IList<IDataOperationError> Errors { get; }

    object Result {
      get;
      set;
    }

    bool Success { get; }

    #endregion Properties
  }
}
