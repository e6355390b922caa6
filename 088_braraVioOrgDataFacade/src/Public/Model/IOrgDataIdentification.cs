/*
 * Gives every model record a settable Guid Oid as its identity.
 */
using System;

namespace braraVio.OrgDataFacade.Public.Model {
  public interface IOrgDataIdentification {
    Guid Oid {
      get;
      set;
    }
  }
}
