/*
 * Entity Framework entity for one row of the Laender table. Column attributes map property names
 * to the table's column names. Index attributes declare non-unique, nonclustered single-column
 * indexes. Only the properties marked DataMember take part in data-contract serialization.
 * RecordNumber is the database-generated key, and Oid is an unmapped alias over RecordOid.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Runtime.Serialization;
using braraVio.OrgDataFacade.Public.Model;

namespace braraVio.OrgDataFacade.Model
{
	/// <summary>
	/// With DataContract, DataContractSerializer writes only the DataMember properties: Domain,
	/// Iso2, Iso3, Name, NameGerman and Phone.
	/// </summary>
	[Serializable]
	[DataContract]

	[Table("Laender")]
	public class OrgDataCountry : IOrgDataCountry
	{
		#region Modification

		[Column("AngelegtAm")]
		public DateTime CreatedOn { get; set; }

		[Column("AngelegtDurch")]
		public string CreatedBy { get; set; }

		[Column("ModifiziertAm")]
		public DateTime ModifiedOn { get; set; }

		[Column("ModifiziertDurch")]
		public string ModifiedBy { get; set; }

		#endregion

		public string Capital { get; set; }

		public string Continent { get; set; }

		[Index("Currency", IsUnique = false, IsClustered = false)]
		public string Currency { get; set; }

		/// <summary>
		/// Domain has no Order, so DataContractSerializer writes it before the ordered members 0 to
		/// 4.
		/// </summary>
		[Index("Domain", IsUnique = false, IsClustered = false)]
		[DataMember]
		public string Domain { get; set; }

		[Column("ID")]
		public string Identifier { get; set; }

		[Column("InEU")]
		public bool IsEUMember { get; set; }

		[Column("IOC")]
		public string Ioc { get; set; }

		[Column("Iso_2")]
		[Index("ISO_2", IsUnique = false, IsClustered = false)]
		[DataMember(Order = 0)]
		public string Iso2 { get; set; }

		[Column("Iso_3")]
		[Index("ISO_3", IsUnique = false, IsClustered = false)]
		[DataMember(Order = 1)]
		public string Iso3 { get; set; }

		[Column("NameInt")]
		[Index("NameInt", IsUnique = false, IsClustered = false)]
		[DataMember(Order = 2)]
		public string Name { get; set; }

		[Column("NameDE")]
		[Index("NameDe", IsUnique = false, IsClustered = false)]
		[DataMember(Order = 3)]
		public string NameGerman { get; set; }

		[Column("NameIso")]
		public string NameIso { get; set; }

		public string Org { get; set; }

		[Column("Phone")]
		[Index("Phone", IsUnique = false, IsClustered = false)]
		[DataMember(Order = 4)]
		public string Phone { get; set; }

		[Column("Postbox")]
		public string PostBoxPhrase { get; set; }

		/// <summary>
		/// The identity key is assigned by the database on insert, so a new entity's value is only
		/// meaningful after saving.
		/// </summary>
		[Key]
		[DatabaseGenerated(DatabaseGeneratedOption.Identity)]
		[Column("__Org_RecordNo")]
		public int RecordNumber { get; set; }

		[Column("__Org_RecordOID")]
		public Guid RecordOid { get; set; }

		/// <summary>
		/// Reads and writes go straight to RecordOid, so both always hold the same value, and
		/// NotMapped keeps a second column from being created.
		/// </summary>
		[NotMapped]
		public Guid Oid
		{
			get { return RecordOid; }

			set { RecordOid = value; }
		}
	}
}
