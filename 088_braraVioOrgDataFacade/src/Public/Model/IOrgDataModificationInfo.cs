/*
 * Tracks who created and last modified a record and when; only the modification pair can be set.
 */
using System;

namespace braraVio.OrgDataFacade.Public.Model {
  public interface IOrgDataModificationInfo {
    #region Properties

    DateTime CreatedOn {
      get;
    }

    string CreatedBy {
      get;
    }

    DateTime ModifiedOn {
      get; 
      set;
    }

    string ModifiedBy {
      get; 
      set;
    }
    #endregion
  }
}
