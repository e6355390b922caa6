/*
 * Exposes one page of typed entries read through a table's index, with entry and page counts.
 */
using System.Collections.Generic;

namespace braraVio.OrgDataFacade.Public.ComponentModel {
  public interface IChangeIndexResult<T>
  {
    int CountEntries { get; }
    int CountPages { get; }
    string CurrentIndex { get; }
    int CurrentPage { get; }
    IEnumerable<T> List { get; }
    string TableName { get; }
  }
}
