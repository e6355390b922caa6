/*
 * Describes a process record stored in the Vorgaenge table, built on OrgDataCommon like the
 * contact model. Every property declared here is a DataMember. Required marks the mandatory ones.
 * The static constructor reads these attributes once to build the field and mandatory-name lists,
 * then asks OrgDataCommon for the property map and relation maps. The instance overrides expose
 * these shared static collections. Save passes the fixed _updateFieldNames array to the base
 * overload, so only the names listed there are sent with every save.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using braraVio.Interop.DbServer;
using braraVio.OrgDataFacade.ComponentModel;
using braraVio.OrgDataFacade.Public;
using braraVio.OrgDataFacade.Public.ComponentModel;
using braraVio.OrgDataFacade.Public.Model;

namespace braraVio.OrgDataFacade.Model
{
	[Serializable]
	[DataContract]

	[OrgDataTable("Vorgaenge")]
	public class OrgDataProcess : OrgDataCommon, IOrgDataProcess
	{
		[DataMember]
		[OrgDbFieldName("Abgeschlossen")]
		public bool Abgeschlossen { get; set; }

		/// <summary>
		/// Required puts AddressId in MandatoryFieldNames, but it is not in _updateFieldNames.
		/// </summary>
		[DataMember]
		[Required]
		public Guid AddressId { get; set; }

		/// <summary>
		/// Required together with MinLength(1) means validation fails for both null and empty text.
		/// </summary>
		[DataMember]
		[OrgDbFieldName("Betreff")]
		[MinLength(1)]
		[Required]
		public string Betreff { get; set; }

		[DataMember]
		[OrgDbFieldName("EndDatum")]
		public DateTime EndDatum { get; set; }

		[DataMember]
		public string Memo { get; set; }

		[DataMember]
		[OrgDbFieldName("Herkunft")]
		public string Herkunft { get; set; }

		[DataMember]
		public string ProcessId { get; set; }

		[DataMember]
		[OrgDbFieldName("Verantwortlich")]
		public string Verantwortlich { get; set; }

		[DataMember]
		[OrgDbFieldName("Kurzbeschreibung")]
		public string Kurzbeschreibung { get; set; }

		[DataMember]
		public DateTime Start { get; set; }

		[DataMember]
		public string Status { get; set; }

		#region Field Declaration

		public override IEnumerable<string> FieldNames => _fieldNames;

		public override IEnumerable<string> MandatoryFieldNames => _mandatoryFieldNames;

		protected override IDictionary<string, PropertyInfo> MappedProperties => _mappedProperties;

		protected override IDictionary<string, OrgDataParserReferenceAttribute> MappedParserRelations => _mappedParserRelations;

		protected override IDictionary<string, OrgDataReferenceAttribute> MappedRelations => _mappedRelations;

		public override IDataOperationResult Save<T>(Database database, Table table, DataOperationResult result)
		{
			return Save<T>(database, table, _updateFieldNames, result);
		}

		#endregion

		#region Static Fields

		private static readonly IEnumerable<string> _fieldNames;
		private static readonly IEnumerable<string> _mandatoryFieldNames;

		private static readonly IDictionary<string, PropertyInfo> _mappedProperties;
		private static readonly IDictionary<string, OrgDataParserReferenceAttribute> _mappedParserRelations;
		private static readonly IDictionary<string, OrgDataReferenceAttribute> _mappedRelations;

		/// <summary>
		/// AddressId and ProcessId are members but are absent here, so this list is narrower than
		/// FieldNames.
		/// </summary>
		private static readonly string[] _updateFieldNames =
		{
			"Abgeschlossen", "Betreff", "EndDatum", "Memo", "Herkunft", "Verantwortlich", "Kurzbeschreibung", "Start", "Status"
		};

		#endregion

		static OrgDataProcess()
		{
			// One GetProperties call feeds both lists. It returns public properties, inherited
			// ones included.
			var properties = typeof(OrgDataProcess).GetProperties();

			_fieldNames = properties
					.Where(pInfo => pInfo.GetCustomAttribute<DataMemberAttribute>() != null)
					.Select(propertyInfo => propertyInfo.Name)
					.ToList();

			// Of the properties declared here, only AddressId and Betreff carry Required, so they
			// are the ones this class adds to the list.
			_mandatoryFieldNames = properties
					.Where(pInfo => pInfo.GetCustomAttribute<RequiredAttribute>() != null)
					.Select(propertyInfo => propertyInfo.Name)
					.ToList();

			_mappedProperties = OrgDataCommon.GetMappedProperties<OrgDataProcess>();

			OrgDataCommon.CreateMappedRelations<OrgDataProcess>(out _mappedRelations, out _mappedParserRelations);
		}

		public OrgDataProcess()
		{
		}
	}
}
