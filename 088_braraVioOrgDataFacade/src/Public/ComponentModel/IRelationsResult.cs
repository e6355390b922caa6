/*
 * Describes one related record by Name, Oid string and Value, with a CanRead flag; all members are
 * read-only.
 */
using Newtonsoft.Json;
using braraVio.OrgDataFacade.Public.Diagnostics;

namespace braraVio.OrgDataFacade.Public.ComponentModel {
  public interface IRelationsResult {
    #region Properties

    bool CanRead { get; }
    string Name { get; }
    string Oid { get; }
    string Value { get; }

    #endregion Properties
  }
}
