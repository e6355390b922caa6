using System;
using System.Runtime.Serialization;
using System.ServiceModel;
using braraVio.Interop.DbServer;
using Newtonsoft.Json;

namespace braraVio.OrgDataFacade.Public.Model {
  /// <summary>
  /// Interface zur Anwendung von persistenten Variablen.
  /// </summary>
  [ServiceKnownType(typeof(OrgDbPersistVarEnum))]
  [ServiceKnownType(typeof(OrgDataValueTypes))]
  public interface IOrgDataPersistedVariable
  {
    #region Properties

    /// <summary>
    /// Gibt an, ob die persistente Variable beschrieben werden kann.
    /// </summary>
    [DataMember]
    bool CanWrite { get; }

    /// <summary>
    /// Erhält einen Kommentar, der beim Auslesen der Datenbank zurückgegeben wird.
    /// </summary>
    /// <value>
    /// Die Kommentar.
    /// </value>
    [DataMember]
    string Comment {
      get;
      set;
    }

    /// <summary>
    /// Erhält den Elementindex der persistenten Variable.
    /// </summary>
    [DataMember]
    int ItemIndex { get; }

    /// <summary>
    /// Erhält den Namen der persistenten Variable.
    /// </summary>
    /// <value>
    /// Der Name.
    /// </value>
    [DataMember]
    string Name {
      get;
      set;
    }

    /// <summary>
    /// Erhält die eindeutige ID der persistenten Variable.
    /// </summary>
    /// <value>
    /// Die OID.
    /// </value>
    [DataMember]
    string Oid { get; }

    /// <summary>
    /// Erhält den Werttyp der persistenten Variable.
    /// </summary>
    [DataMember]
    OrgDataValueTypes Type { get; }

    /// <summary>
    /// Gibt an, ob die persistente Variable im Aktivitätenindex, Dokumentenindex oder im normalen Suchmaskenindex steht.
    /// </summary>
    /// <value>
    /// Die Indexdefinition.
    /// </value>
    [DataMember]
    bool UsedInIndex { get; }

    /// <summary>
    /// Erhält den Wert der persistenten Variable.
    /// </summary>
    /// <value>
    /// Der Wert.
    /// </value>
    [DataMember]
    object Value {
      // An untyped value; its runtime type should match Type.
      get;
      set;
    }

    /// <summary>
    /// The value as an Array, for variables whose Type includes the Array flag.
    /// </summary>
    [DataMember]
    Array ValueAsArray { get; }
    #endregion Properties

    #region Methods

    /// <summary>
    /// Löscht das Objekt.
    /// </summary>
    void Drop();

    /// <summary>
    /// Wählt eine persistente Variable anhand des Wertes aus.
    /// </summary>
    /// <param name="varValue">
    /// Der Wert, nach dem es aufzulösen gilt.
    /// </param>
    void Select(object varValue);

    /// <summary>
    /// Wählt eine persistente Variable anhand des Index aus.
    /// </summary>
    /// <param name="index">
    /// Der Index für die Auflösung.
    /// </param>
    void SelectIndex(int index);

    /// <summary>
    /// Binary and JSON forms for transport.
    /// </summary>
    byte[] ToBinaryArray();

    string ToJson();
    #endregion Methods
  }
}
