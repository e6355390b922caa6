/*
 * Builds a serializable summary of a document attached to a database field, copying its id,
 * extension, type, size, permissions and link data and deriving a MIME type. The default
 * constructor leaves all values unset. The Field constructor fills them only when the field has a
 * document with an oid. It always releases that COM object afterwards.
 */
using System;
using System.Linq;
using braraVio.Common.Diagnostics;
using braraVio.Common.Interop;
using braraVio.Interop.DbServer;
using braraVio.OrgDataFacade.Public.Model;

namespace braraVio.OrgDataFacade.Model
{
	[Serializable]
	public class OrgDataDocumentInfo : IOrgDataDocumentInfo
	{
		#region Fields

		private static readonly log4net.ILog _logger =
			LoggerExtensions.Logger(typeof(OrgDataDocumentInfo));

		#endregion

		public bool CanRead { get; private set; }

		public bool CanWrite { get; private set; }

		public string Description { get; set; }

		public string DocExtension { get; set; }

		public byte[] DocData { get; set; }

		public Guid DocId { get; set; }

		public long DocSize { get; set; }

		public int DocType { get; set; }

		public string DownloadName { get; set; }

		public bool IsLink { get; set; }

		public bool IsUrl { get; set; }

		public bool IsValid { get; set; }

		public string LinkName { get; set; }

		public string PseudoLink { get; set; }

		public string Mime { get; set; }

		public OrgDataDocumentInfo()
		{
		}

		/// <summary>
		/// Early returns leave IsValid false and every other value at its default. Exceptions
		/// propagate after the finally block runs.
		/// </summary>
		public OrgDataDocumentInfo(Field field)
		{
			Document doc = null;
			try
			{
				doc = field.Document;
				if (doc == null)
				{
					return;
				}

				if (doc._Oid == null)
				{
					return;
				}

				// Each element contributes its low byte, then its high byte; for example, 0x1234
				// becomes 0x34, 0x12.
				byte[] raw = doc._Oid.SelectMany(c => new[] { (byte)c, (byte)(c >> 8) }).ToArray();

				// Only a 16-byte result, that is eight elements, becomes DocId; any other length
				// leaves it as Guid.Empty.
				if (raw.Length == 16)DocId = new Guid(raw);

				_logger.Debug($"Creating DocInfo [Oid|Ext|Type|Link] '{DocId}|{doc[OrgDbDocSaveAsEnum.ORGDB_DOCSAVEAS_FILE]}|{(int)doc.Type}|{doc.LinkName}'");

				DocType = (int)doc.Type;

				// The comparison ignores case in UserType but not in the extension, so an
				// extension of ".PDF" is still replaced with ".pdf".
				if (doc.UserType.ToLowerInvariant() == "acrobat document" &&
				    !doc[OrgDbDocSaveAsEnum.ORGDB_DOCSAVEAS_FILE].StartsWith(".pdf"))
				{
					DocExtension = ".pdf";
					DocType = (int)doc.Type;
				}
				else
				{
					DocExtension = doc[OrgDbDocSaveAsEnum.ORGDB_DOCSAVEAS_FILE];
				}
				
				CanRead = doc.CanRead;
				CanWrite = doc.CanWrite;
				DocSize = doc.Size;
				// A URL document uses its link name as the pseudo link; every other document uses
				// the DocId text.
				PseudoLink = doc.IsUrl ? doc.LinkName : DocId.ToString();
				IsLink = doc.Type == OrgDbDocTypesEnum.ORGDB_DOC_LINKED;
				IsUrl = doc.IsUrl;
				LinkName = doc.LinkName;
				// A null extension gives a null Mime without calling the map.
				Mime = DocExtension == null ? null : MimeTypeMap.GetMimeType(DocExtension);
				Description = field.Name + " : " + DocExtension;
				IsValid = true;
			}
			finally
			{
				// Runs on every path, including the early returns once doc is set, so the COM
				// reference is released even when construction stops.
				if (doc != null)
				{
					doc.ReleaseIfComObject();
				}
			}
		}
	}
}
