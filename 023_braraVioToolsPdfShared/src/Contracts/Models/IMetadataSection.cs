namespace braraVio.Tools.Pdf.Contracts.Models.Config;

/// <summary>How an e-invoice (ZUGFeRD / Factur-X) is embedded; the numbers are the library's enum codes.</summary>
public interface IMetadataSection
{
    int PdfConformanceLevel { get; set; }
    int ZugferdConformanceLevel { get; set; }
    string FileName { get; set; }
    int PdfAttachmentRelationship { get; set; }
    string Description { get; set; }
    string MimeType { get; set; }
}
