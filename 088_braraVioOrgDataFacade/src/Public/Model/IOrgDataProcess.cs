using System;
using braraVio.OrgDataFacade.Public.ComponentModel;
using braraVio.OrgDataFacade.Public.Model;
using Newtonsoft.Json;

namespace braraVio.OrgDataFacade.Public.Model
{

  /// <summary>
  /// A process record linked to an address by a Guid. It groups activities through their VorgangID.
  /// </summary>
  public interface IOrgDataProcess : IOrgDataModificationInfo, IOrgDataIdentification {
    #region Properties
    /// <summary>
    /// Gets or sets a value indicating whether the process is finished.
    /// </summary>
    /// <value>
    ///   <c>true</c> if the process is finished; otherwise, <c>false</c>.
    /// </value>
    bool Abgeschlossen {
      get;
      set;
    }

    /// <summary>
    /// Gets or sets the address.
    /// </summary>
    /// <value>
    /// The address.
    /// </value>
    Guid AddressId {
      // Guid.Empty means no address is linked.
      get;
      set;
    }

    /// <summary>
    /// Gets or sets the subject.
    /// </summary>
    /// <value>
    /// The subject.
    /// </value>
    string Betreff {
      get;
      set;
    }

    /// <summary>
    /// Gets or sets the process' end date.
    /// </summary>
    /// <value>
    /// The process's end date.
    /// </value>
    DateTime EndDatum {
      // Start and EndDatum are non-nullable; an unset date is DateTime.MinValue. Abgeschlossen is
      // stored apart from EndDatum and not derived from it.
      get;
      set;
    }

    /// <summary>
    /// Gets or sets the memo.
    /// </summary>
    /// <value>
    /// The memo.
    /// </value>
    string Memo {
      get;
      set;
    }

    /// <summary>
    /// Gets or sets the origin.
    /// </summary>
    /// <value>
    /// The origin.
    /// </value>
    /// <remarks>Gets the "herkunft" field.</remarks>
    string Herkunft {
      get;
      set;
    }

    /// <summary>
    /// Gets or sets the process identifier.
    /// </summary>
    /// <value>
    /// The process identifier.
    /// </value>
    string ProcessId {
      // A string key, separate from the Guid Oid.
      get;
      set;
    }

    /// <summary>
    /// Gets or sets the accountable person.
    /// </summary>
    /// <value>
    /// The accountable person.
    /// </value>
    string Verantwortlich {
      get;
      set;
    }

    /// <summary>
    /// Gets or sets the description.
    /// </summary>
    /// <value>
    /// The description.
    /// </value>
    string Kurzbeschreibung {
      get; set;
    }

    /// <summary>
    /// Gets or sets the process' start date.
    /// </summary>
    /// <value>
    /// The process's start date.
    /// </value>
    DateTime Start {
      get;
      set;
    }

    /// <summary>
    /// Gets or sets the status text.
    /// </summary>
    /// <value>
    /// The status text.
    /// </value>
    string Status {
      // Free status text, not an enum.
      get;
      set;
    }
    #endregion Properties
  }
}
