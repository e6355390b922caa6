/*
 * Entity Framework entity holding one metadata row that pairs an application member and type with
 * a database table, column and type, plus size, default and validation settings.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using braraVio.OrgDataFacade.Public.Model;

namespace braraVio.OrgDataFacade.Model
{
	public class OrgDataMetadata : IOrgDataMetadata
	{
		public string AppMember { get; set; }

		public string AppMemberType { get; set; }

		public string AppType { get; set; }

		public bool CanValidateOnClient { get; set; }

		public string ConvertOnSave { get; set; }

		public string DatabaseColumn { get; set; }

		public string DatabaseTable { get; set; }

		public string DatabaseType { get; set; }

		public string DefaultValue { get; set; }

		public bool IsReadonly { get; set; }

		public string LookupName { get; set; }

		public int MaxSize { get; set; }

		public int MinSize { get; set; }

		public int Precision { get; set; }

		/// <summary>
		/// Explicitly made the key and filled by the database, so a new row's UniqueId is only
		/// known after saving.
		/// </summary>
		[Key]
		[DatabaseGenerated(DatabaseGeneratedOption.Identity)]
		[Column("UniqueId")]
		public int UniqueId { get; set; }

		public string ValidationErrorMessageKey { get; set; }

		public string ValidationExpression { get; set; }
	}
}
