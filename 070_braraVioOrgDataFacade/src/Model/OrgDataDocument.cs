/*
 * Entity Framework entity for rows of __Org_Documents, keyed by DocOid and holding the document
 * bytes, link, owner and permission ids, text and optional timestamps.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace braraVio.OrgDataFacade.Model
{
	[Table("__Org_Documents")]
	public class OrgDataDocument
	{
		[Key]
		public Guid DocOid { get; set; }

		public byte[] DocData { get; set; }

		public string DocLink { get; set; }

		public Guid DocSessionOid { get; set; }

		/// <summary>
		/// The nullable DateTime and byte properties allow null columns; the Guid ones cannot be
		/// null.
		/// </summary>
		public DateTime? DocCreationTime { get; set; }

		public DateTime? DocModificationTime { get; set; }

		public Guid DocUserClsID { get; set; }

		public byte? DocType { get; set; }

		public Guid DocOwner { get; set; }

		public Guid DocReadPermission { get; set; }

		public Guid DocWritePermission { get; set; }

		public string DocExtension { get; set; }

		public string DocText { get; set; }

		public DateTime? DocTextModificationTime { get; set; }
	}
}
