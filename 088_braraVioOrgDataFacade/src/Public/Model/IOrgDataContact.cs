/*
 * Extends the short contact with full contact details: birthday, business card Guid, extra e-mail,
 * phone and fax values, flags and notes, along with Oid and creation and modification data. Most
 * members carry a Column attribute naming a German column that differs from the English property
 * name, so renames must keep each pairing in step.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Runtime.Serialization;
using braraVio.OrgDataFacade.Public.ComponentModel;
using braraVio.OrgDataFacade.Public.Model;

namespace braraVio.OrgDataFacade.Public.Model {
  /// <summary>
  /// Interface for a contact.
  /// </summary>
  public interface IOrgDataContact
    : IOrgDataShortContact, IOrgDataIdentification, IOrgDataModificationInfo {

    #region Properties
    [DataMember]
    [Column("Geburtstag")]
    DateTime Birthday { get; set; }

    [DataMember]
    [Column("Visitenkarte")]
    Guid BusinessCardId { get; set; }

    [DataMember]
    [Column("Email2")]
    string EMail2 { get; set; }

    [DataMember]
    [Column("EmailPrivat")]
    string EMailPrivate { get; set; }

    [DataMember]
    [Column("EmailPrivat2")]
    string EMailPrivate2 { get; set; }

    [DataMember]
    [Column("Zusatz")]
    string Extension {
      get;
      set;
    }

    [DataMember]
    [Column("TelefaxPrivat")]
    string FaxPrivate {
      get;
      set;
    }

    /// <summary>
    /// Marked NotMapped instead of given a Column, and typed object, so it holds arbitrary data
    /// outside the column mapping while still marked DataMember.
    /// </summary>
    [DataMember]
    [NotMapped]
    object InfoObject { get; set; }

    [DataMember]
    [Column("RechnungsEmpfaenger")]
    bool IsInvoiceReceiver { get; set; }

    [DataMember]
    [Column("Hauptansprechpartner")]
    bool IsMainContact { get; set; }

    [DataMember]
    [Column("Vip")]
    bool IsVip { get; set; }

    /// <summary>
    /// Memo and PhonePerson carry no Column attribute, so no column name is given for them here.
    /// </summary>
    [DataMember]
    string Memo {
      get;
      set;
    }

    /// <summary>
    /// The Column attribute ties Parole to the column Anrede; keep the two in step when renaming
    /// either.
    /// </summary>
    [DataMember]
    [Column("Anrede")]
    string Parole { get; set; }

    [DataMember]
    [Column("TelefonMobil")]
    string PhoneMobile { get; set; }

    [DataMember]
    [Column("TelefonMobilPrivat")]
    string PhoneMobilePrivate { get; set; }

    [DataMember]
    string PhonePerson { get; set; }

    [DataMember]
    [Column("VersandMedium")]
    string ShippingMode { get; set; }

    [DataMember]
    [Column("Titel")]
    string Title { get; set; }
    #endregion Properties
  }
}
