/*
 * Holds the header fields of a stored document as settable properties, plus a class id parsed once
 * from a string constant that StoredDocument.IsUrl compares against UserClsId.
 */
using System;

namespace braraVio.Common.Interop.OrgDb
{
    public class DocumentHeader
    {
        public const string ClsidHtmlDocument = "{25336920-03F9-11cf-8FD0-00AA00686F13}";
        public static readonly Guid GuidHtmlDocument = Guid.Parse(ClsidHtmlDocument);

        public DateTime CreationTime { get; set; }
        public int Length { get; set; }
        public DateTime ModificationTime { get; set; }
        public Guid OwnerOid { get; set; }
        public Guid ReadPermissionOid { get; set; }
        public Guid SessionOid { get; set; }
        public int Type { get; set; }
        public Guid UserClsId { get; set; }
        public Guid WritePermissionOid { get; set; }
        /// <summary>
        /// Always 100, whatever the property values are.
        /// </summary>
        public int HeaderSizeInBytes => 100;
    }
}
