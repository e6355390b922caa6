/*
 * Holds one contact record as an extension of OrgDataShortContact, adding birthday, e-mail, phone,
 * fax, memo and flag properties, many tagged with OrgDbFieldName and a different name string. The
 * static constructor builds the field-name list, the property map and the two relation maps once
 * for the type. Every instance then hands these same read-only collections to the base class
 * through its overrides. Save goes through the base overload with a fixed array of field names
 * rather than a list built per call.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations.Schema;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using braraVio.Common.Diagnostics;
using braraVio.Interop.DbServer;
using braraVio.OrgDataFacade.ComponentModel;
using braraVio.OrgDataFacade.Public;
using braraVio.OrgDataFacade.Public.ComponentModel;
using braraVio.OrgDataFacade.Public.Model;

namespace braraVio.OrgDataFacade.Model
{
	[Serializable]
	[DataContract]
	public class OrgDataContact : OrgDataShortContact, IOrgDataContact
	{
		[OrgDbFieldName("Geburtstag")]
		public DateTime Birthday { get; set; }

		public Guid BusinessCardId { get; set; }

		public string EMail2 { get; set; }

		[OrgDbFieldName("EMailPrivat")]
		public string EMailPrivate { get; set; }

		[OrgDbFieldName("EMailPrivat2")]
		public string EMailPrivate2 { get; set; }

		public string Extension { get; set; }

		[OrgDbFieldName("TelefaxPrivat")]
		public string FaxPrivate { get; set; }

		public bool IsInvoiceReceiver { get; set; }

		[OrgDbFieldName("Hauptansprechpartner")]
		public bool IsMainContact { get; set; }

		[OrgDbFieldName("VIP")]
		public bool IsVip { get; set; }

		public string Memo { get; set; }

		[OrgDbFieldName("Anrede")]
		public string Parole { get; set; }

		[OrgDbFieldName("TelefonMobil")]
		public string PhoneMobile { get; set; }

		[OrgDbFieldName("TelefonMobilPrivat")]
		public string PhoneMobilePrivate { get; set; }

		/// <summary>
		/// Unlike the other tagged properties, this one names no source field; it gives a
		/// CustomFunction string instead.
		/// </summary>
		[OrgDataInitializeFrom("", CustomFunction = "TelefonPerson()")]
		public string PhonePerson { get; set; }

		public string ShippingMode { get; set; }

		[OrgDbFieldName("Titel")]
		public string Title { get; set; }

		#region Custom Fields

		/// <summary>
		/// NotMapped keeps InfoObject and ImageData out of the Entity Framework mapping.
		/// </summary>
		[NotMapped]
		public object InfoObject { get; set; }

		[NotMapped]
		public string ImageData
		{
			get
			{
				InternalDocuments.ContainsKey("InfoObject");
				return null;
			}
		}

		#endregion

		#region Field Declaration

		/// <summary>
		/// Static counterpart of FieldNames, so callers can read the member list without an
		/// instance; both return the same list object.
		/// </summary>
		public static IEnumerable<string> DataMembers => _fieldNames;

		public override IEnumerable<string> FieldNames => _fieldNames;

		protected override IDictionary<string, PropertyInfo> MappedProperties => _mappedProperties;

		protected override IDictionary<string, OrgDataParserReferenceAttribute> MappedParserRelations => _mappedParserRelations;

		protected override IDictionary<string, OrgDataReferenceAttribute> MappedRelations => _mappedRelations;

		/// <summary>
		/// Every contact passes the same static _updateFieldNames array, so the base overload
		/// always receives this one set of names together with the database, table and result.
		/// </summary>
		public override IDataOperationResult Save<T>(Database database, Table table, DataOperationResult result)
		{
			return Save<T>(database, table, _updateFieldNames, result);
		}

		#endregion

		#region Static Fields

		private static readonly IEnumerable<string> _fieldNames;
		private static readonly IDictionary<string, PropertyInfo> _mappedProperties;
		private static readonly IDictionary<string, OrgDataParserReferenceAttribute> _mappedParserRelations;
		private static readonly IDictionary<string, OrgDataReferenceAttribute> _mappedRelations;

		/// <summary>
		/// Static field initializers run before the static constructor body, so this array is
		/// filled before any instance exists. The names are passed to the base Save exactly as
		/// written, so each must match what that overload looks them up by.
		/// </summary>
		private static readonly string[] _updateFieldNames =
		{
			"Abteilung", "EMail", "Telefax", "Vorname", "Funktion", "Name", "Telefon", "TelefonIp", "TelefonPrivat",
			"Frauherr", "Title", "Telefax", "Memo", "IsMainContact", "IsVip", "EMail2", "EMailPrivate", "EMailPrivate2",
			"PhoneMobile", "PhoneMobilePrivate", "FaxPrivate", "Oid", "Birthday"
		};

		#endregion

		static OrgDataContact()
		{
			// GetProperties returns public properties, inherited ones included, and only those
			// marked DataMember are kept. None of the properties declared in this class carry that
			// attribute, so any entries come from the base type.
			_fieldNames = typeof(OrgDataContact)
				.GetProperties()
				.Where(pInfo => pInfo.GetCustomAttribute<DataMemberAttribute>() != null)
				.Select(propertyInfo => propertyInfo.Name)
				.ToList();

			_mappedProperties = OrgDataCommon.GetMappedProperties<OrgDataContact>();

			// Both relation maps come from one call through out parameters; being readonly, they
			// can only be assigned here.
			OrgDataCommon.CreateMappedRelations<OrgDataContact>(out _mappedRelations, out _mappedParserRelations);
		}

		public OrgDataContact()
		{
		}
	}
}
