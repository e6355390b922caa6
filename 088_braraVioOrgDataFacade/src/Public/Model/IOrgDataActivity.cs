/*
 * Defines an activity record that combines identity, creation and modification data, an attached
 * document list and loading from a JsonObjectTree with its own settable fields. Every field is a
 * plain get/set property, so implementations decide how values are stored and checked.
 */
using System;
using braraVio.OrgDataFacade.Public.ComponentModel;
using braraVio.OrgDataFacade.Public.Model;
using Newtonsoft.Json;

namespace braraVio.OrgDataFacade.Public.Model
{
  /// <summary>
  /// Interface for an activity.
  /// </summary>
  public interface IOrgDataActivity: IOrgDataModificationInfo,
    IOrgDataIdentification, IOrgDataWithDocuments, IJsonAware {
    #region Properties

    string Absender {
      get;
      set;
    }

    string AbsenderTechnisch {
      get;
      set;
    }

    string AusgangsAktivitaetID {
      get;
      set;
    }

    string AusgangsDokumentID {
      get;
      set;
    }

    string Betreff {
      get;
      set;
    }

    /// <summary>
    /// Datum and DatumBis are both DateTime; nothing here requires DatumBis to fall on or after
    /// Datum.
    /// </summary>
    DateTime Datum {
      get;
      set;
    }

    DateTime DatumBis {
      get;
      set;
    }

    bool Eingang {
      get;
      set;
    }

    string Empfaenger {
      get;
      set;
    }

    string EmpfaengerTechnisch {
      get;
      set;
    }

    bool Erledigt {
      get;
      set;
    }

    /// <summary>
    /// ID is a string kept apart from the Guid Oid inherited through IOrgDataIdentification, so a
    /// record carries both identifiers.
    /// </summary>
    string ID {
      get;
      set;
    }

    string Memo {
      get;
      set;
    }

    string Prioritaet {
      get;
      set;
    }

    string Referenz {
      get;
      set;
    }

    DateTime ReferenzDatum {
      get;
      set;
    }

    string Typ {
      get;
      set;
    }

    string Verantwortlich {
      get;
      set;
    }

    DateTime VorAlarm {
      get;
      set;
    }

    string VorgangID {
      get;
      set;
    }
    #endregion Properties
  }
}
