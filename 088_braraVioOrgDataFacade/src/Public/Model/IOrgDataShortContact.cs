/*
 * Defines the basic contact fields that the full contact interface builds on, each marked
 * DataMember and most given a Column attribute naming their database column, alongside the
 * inherited Guid Oid.
 */
using System.ComponentModel.DataAnnotations.Schema;
using System.Runtime.Serialization;

namespace braraVio.OrgDataFacade.Public.Model
{
  /// <summary>
  /// Interface for a short contact.
  /// </summary>
  public interface IOrgDataShortContact : IOrgDataIdentification {

    #region Properties
    [DataMember]
    [Column("Abteilung")]
    string Abteilung { get; set; }

    /// <summary>
    /// AdressID is a string with no Column attribute, unlike the Guid Oid inherited from
    /// IOrgDataIdentification.
    /// </summary>
    [DataMember]
    string AdressID { get; set; }

    [DataMember]
    [Column("Email")]
    string EMail { get; set; }

    [DataMember]
    [Column("Frauherr")]
    string Frauherr { get; set; }

    [DataMember]
    [Column("Funktion")]
    string Funktion { get; set; }

    [DataMember]
    [Column("Name")]
    string Name { get; set; }

    [DataMember]
    [Column("Telefax")]
    string Telefax { get; set; }

    [DataMember]
    [Column("Telefon")]
    string Telefon { get; set; }

    /// <summary>
    /// The Column attribute spells the column TelefonIP, differing in case from the property name.
    /// </summary>
    [DataMember]
    [Column("TelefonIP")]
    string TelefonIp { get; set; }

    [DataMember]
    [Column("TelefonPrivat")]
    string TelefonPrivat { get; set; }

    [DataMember]
    [Column("Vorname")]
    string Vorname { get; set; }
    #endregion Properties
  }

}
