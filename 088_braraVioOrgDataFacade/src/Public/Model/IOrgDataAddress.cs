using braraVio.OrgDataFacade.Public.ComponentModel;
using braraVio.OrgDataFacade.Public.Model;
using Newtonsoft.Json;

namespace braraVio.OrgDataFacade.Public.Model
{
  /// <summary>
  /// Interface for an address.
  /// </summary>
  public interface IOrgDataAddress : IOrgDataIdentification, IOrgDataModificationInfo, IJsonAware
  {

    #region Properties

    /// <summary>
    /// The full address record. Postal, Postfach, invoice and delivery address blocks each have
    /// their own set of name and place fields.
    /// </summary>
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

    /// <summary>
    /// Postal codes are strings so that leading zeros and letters are kept.
    /// </summary>
    string Plz {
      get;
      set;
    }

    string Ort {
      get;
      set;
    }

    /// <summary>
    /// A string rather than a link to an IOrgDataCountry record.
    /// </summary>
    string Land {
      get;
      set;
    }

    string Telefon1 {
      get;
      set;
    }

    string Telefon2 {
      get;
      set;
    }

    string EMail {
      get;
      set;
    }

    string EMail2 {
      get;
      set;
    }

    /// <summary>
    /// Address for sending invoices by e-mail, with a second field for a copy recipient.
    /// </summary>
    string EMailRechnungsversand {
      get;
      set;
    }

    string EMailRechnungsversandCopy {
      get;
      set;
    }

    string Telefax {
      get;
      set;
    }

    string Telefax2 {
      get;
      set;
    }

    string Referenz {
      get;
      set;
    }

    string Url { 
      get; 
      set; 
    }

    string Logo { 
      get; 
      set; 
    }

    /// <summary>
    /// Free-text shipping medium. The VersandPer flags further down cover mail, fax and letter as
    /// separate booleans.
    /// </summary>
    string VersandMedium {
      get;
      set;
    }

    /// <summary>
    /// Free text, not a boolean flag.
    /// </summary>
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

    #region Adressenspezifische Felder

    /// <summary>
    /// Gets or sets the Pobox.
    /// </summary>
    /// <value>
    /// The Pobox.
    /// </value>
    string Postfach {
      // Postfach fields mirror the main name and place fields, so that mail can go to a PO box
      // instead of the street address.
      get;
      set;
    }
    /// <summary>
    /// Gets or sets the Name of the PoboxAddressee.
    /// </summary>
    /// <value>
    /// The Name of the PoboxAddressee.
    /// </value>
    string PostfachAn {
      get;
      set;
    }
    /// <summary>
    /// Gets or sets the PoboxTitle.
    /// </summary>
    /// <value>
    /// The PoboxTitle.
    /// </value>
    string PostfachTitel {
      get;
      set;
    }
    /// <summary>
    /// Gets or sets the PoboxForename.
    /// </summary>
    /// <value>
    /// The PoboxForename.
    /// </value>
    string PostfachVorname {
      get;
      set;
    }
    /// <summary>
    /// Gets or sets the PoboxLastname.
    /// </summary>
    /// <value>
    /// The PoboxLastname.
    /// </value>
    string PostfachName {
      get;
      set;
    }
    /// <summary>
    /// Gets or sets the PoboxExtension.
    /// </summary>
    /// <value>
    /// The PoboxExtension.
    /// </value>
    string PostfachZusatz {
      get;
      set;
    }
    /// <summary>
    /// Gets or sets the PoboxZip.
    /// </summary>
    /// <value>
    /// The PoboxZip.
    /// </value>
    string PostfachPlz {
      get;
      set;
    }
    /// <summary>
    /// Gets or sets the PoboxCity.
    /// </summary>
    /// <value>
    /// The PoboxCity.
    /// </value>
    string PostfachOrt {
      get;
      set;
    }
    /// <summary>
    /// Gets or sets the PoboxCountry.
    /// </summary>
    /// <value>
    /// The PoboxCountry.
    /// </value>
    string PostfachLand {
      get;
      set;
    }

    /// <summary>
    /// Gets or sets the PoboxFullAddress.
    /// </summary>
    /// <value>
    /// The PoboxFullAddress.
    /// </value>
    string PostfachAnschrift {
      // The assembled Postfach address as one string, stored next to its parts; changing a part
      // does not update it through this interface.
      get;
      set;
    }

    /// <summary>
    /// The invoice address block mirrors the Postfach block; RechnungAnschrift holds the assembled
    /// text.
    /// </summary>
    string RechnungAn {
      get;
      set;
    }

    string RechnungTitel {
      get;
      set;
    }
    
    string RechnungVorname {
      get;
      set;
    }
    
    string RechnungName {
      get;
      set;
    }

    string RechnungZusatz {
      get;
      set;
    }

    string RechnungPlz {
      get;
      set;
    }

    string RechnungOrt {
      get;
      set;
    }

    string RechnungLand {
      get;
      set;
    }

    string RechnungAnschrift  {
      get;
      set;
    }

    /// <summary>
    /// The delivery address block follows the same layout as the invoice block.
    /// </summary>
    string LieferAn {
      get;
      set;
    }
    
    string LieferTitel {
      get;
      set;
    }
    
    string LieferVorname {
      get;
      set;
    }

    string LieferName {
      get;
      set;
    }

    string LieferZusatz {
      get;
      set;
    }

    string LieferPlz {
      get;
      set;
    }

    string LieferOrt {
      get;
      set;
    }

    string LieferLand {
      get;
      set;
    }

    string LieferAnschrift {
      get;
      set;
    }


    #endregion

    #region Bankverbindungsdaten
    /// <summary>
    /// Bank and card data are all strings, including account numbers and expiry, so that leading
    /// zeros and formatting are kept.
    /// </summary>
    string Kontoinhaber { 
      get;
      set;
    }

    string Kontonummer {
      get;
      set;
    }

    string Blz {
      get;
      set;
    }

    string Bankname {
      get;
      set;
    }

    string IBAN {
      get;
      set;
    }

    string SWIFTBIC {
      get;
      set;
    }

    string KreditkartenTyp {
      get;
      set;
    }

    string KreditkartenInhaber {
      get;
      set;
    }

    string KreditkartenNummer {
      get;
      set;
    }

    string KreditkartenGueltigkeit {
      get;
      set;
    }

    string Zahlungsweise {
      get;
      set;
    }

    #endregion

    #region Gesetzlich relevante Felder
    /// <summary>
    /// Legal and tax identifiers, held as strings.
    /// </summary>
    string UStId {
      get;
      set;
    }

    string HandelsregisterGericht {
      get;
      set;
    }

    string HandelsregisterNummer {
      get;
      set;
    }

    string SteueridentifikationsNummer {
      get;
      set;
    }

    string SteuerNummer {
      get;
      set;
    }

    #endregion

    #region Restliche Felder
    /// <summary>
    /// VerknuepftMitId points to a linked record; the two Art fields give the kind of link.
    /// </summary>
    string VerknuepftMitId {
      get;
      set;
    }

    string VerknuepftMitArt1 {
      get;
      set;
    }

    string VerknuepftMitArt2 {
      get;
      set;
    }

    /// <summary>
    /// Gets or sets the DuplicatesExcluded.
    /// </summary>
    /// <value>
    /// The DuplicatesExcluded.
    /// </value>
    string DublettenAusschluss {
      // A string, not a boolean, despite describing an exclusion.
      get;
      set;
    }

    /// <summary>
    /// The assembled address text for the main address.
    /// </summary>
    string Anschrift {
      get;
      set;
    }

    #endregion

    /// <summary>
    /// Each flag withholds one discount stage on its own; both can be set at once.
    /// </summary>
    bool SkontoStufe1NichtGewaehren {
      get;
      set;
    }

    bool SkontoStufe2NichtGewaehren {
      get;
      set;
    }

    /// <summary>
    /// Gets or sets the Versand Email ja/nein.
    /// </summary>
    /// <value>
    /// Die E-Mail-Versandinfo.
    /// </value>
    bool VersandPerEMail {
      get;
      set;
    }

    bool VersandPerFax {
      get;
      set;
    }

    bool VersandPerBrief {
      get;
      set;
    }

    #endregion Properties

  }

  /// <summary>
  /// Minimal name and place fields, with no identity or modification info, for passing an address
  /// as plain data.
  /// </summary>
  public interface IOrgDataAddressInfo {
    #region Properties
    string An {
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

    string Name {
      get;
      set;
    }

    string Zusatz {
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

    string Anschrift {
      get;
      set;
    }
    #endregion Properties
  }
}
