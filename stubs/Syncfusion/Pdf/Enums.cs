// Stand-in for the Syncfusion.Pdf conformance enums (commercial library, not served). The codes are
// the ones the PDF tool's settings use (Files\configurations.json, braraVio.Tools.Pdf.Models):
// PdfConformanceLevel 4 = PDF/A-3B, ZugferdConformanceLevel 1 = Basic.
namespace Syncfusion.Pdf;

public enum PdfConformanceLevel
{
    None = 0,
    Pdf_A1B = 1,
    Pdf_A2B = 2,
    Pdf_A3A = 3,
    Pdf_A3B = 4,
}

public enum ZugferdConformanceLevel
{
    None = 0,
    Basic = 1,
    Comfort = 2,
    Extended = 3,
    Minimum = 4,
    EN16931 = 5,
}
