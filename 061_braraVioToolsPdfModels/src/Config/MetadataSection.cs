/*
 * Supplies default settings for attaching a Factur-X XML file to a PDF: file name, description,
 * MIME type and numeric conformance and relationship levels, each replaceable through its setter.
 */
using braraVio.Tools.Pdf.Contracts.Models.Config;

namespace braraVio.Tools.Pdf.Models.Config;

internal class MetadataSection : IMetadataSection
{
    public int PdfConformanceLevel { get; set; } = 4;
    public int ZugferdConformanceLevel { get; set; } = 1;
    public string FileName { get; set; } = "factur-x.xml";
    public int PdfAttachmentRelationship { get; set; } = 2;
    public string Description { get; set; } = "Factur-X";
    public string MimeType { get; set; } = "application/xml";
}
