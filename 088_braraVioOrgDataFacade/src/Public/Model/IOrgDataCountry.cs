/*
 * Describes a country record through read-only values such as names, ISO codes, capital, currency
 * and Phone, plus an int RecordNumber and Guid RecordOid beside the inherited settable Oid.
 */
using System;

namespace braraVio.OrgDataFacade.Public.Model {
  public interface IOrgDataCountry : IOrgDataModificationInfo, IOrgDataIdentification
  {
    #region Properties
    string Capital { get; }
    string Continent { get; }
    string Currency { get; }
    string Domain { get; }
    string Identifier { get; }
    bool IsEUMember { get; }
    string Ioc { get; }
    string Iso2 { get; }
    string Iso3 { get; }
    string Name { get; }
    string NameGerman { get; }
    string NameIso { get; }
    string Org { get; }
    string Phone { get; }
    string PostBoxPhrase { get; }
    int RecordNumber { get; }
    Guid RecordOid { get; }
    #endregion Properties
  }
}
