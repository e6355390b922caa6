/*
 * Defines a reduced address record with name parts, street, postcode, city, country, phone,
 * e-mail, fax and notes, plus the inherited Oid and creation and modification data.
 */
namespace braraVio.OrgDataFacade.Public.Model
{
  /// <summary>
  /// Interface for a short address.
  /// </summary>
  public interface IOrgDataShortAddress : IOrgDataIdentification, IOrgDataModificationInfo {

    #region Properties

    string An {
      get;
      set;
    }

    string Name {
      get;
      set;
    }

    string Titel {
      get;
      set;
    }

    string Vorname {
      get;
      set;
    }

    string Zusatz {
      get;
      set;
    }

    string Strasse {
      get;
      set;
    }

    string Plz {
      get;
      set;
    }

    string Ort {
      get;
      set;
    }

    string Land {
      get;
      set;
    }

    /// <summary>
    /// LandFull is the only member here without a setter, so callers can read it but never assign
    /// it through this interface.
    /// </summary>
    string LandFull {
      get;
    }

    string Telefon1 {
      get;
      set;
    }

    string EMail {
      get;
      set;
    }

    string Telefax {
      get;
      set;
    }

    string Referenz {
      get;
      set;
    }

    string Sperrvermerk {
      get;
      set;
    }

    string Anrede {
      get;
      set;
    }

    string Memo {
      get;
      set;
    }

    string Kurzname {
      get;
      set;
    }

    #endregion Properties
  }
}
