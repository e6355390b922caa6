// Stand-in for Syncfusion.Pdf.Interactive.PdfAttachmentRelationship (commercial library, not
// served): the PDF 2.0 /AFRelationship values; code 2 = Alternative, as Factur-X asks.
namespace Syncfusion.Pdf.Interactive;

public enum PdfAttachmentRelationship
{
    Source = 0,
    Data = 1,
    Alternative = 2,
    Supplement = 3,
    EncryptedPayload = 4,
    FormData = 5,
    Schema = 6,
    Unspecified = 7,
}
