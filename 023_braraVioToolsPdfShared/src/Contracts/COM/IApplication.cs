using System.Runtime.InteropServices;

namespace braraVio.Tools.Pdf.Contracts.COM;

/// <summary>
/// The COM surface of braraVio.Tools.Pdf.Application, called late-bound by the CRM and macros.
/// </summary>
[ComVisible(true)]
[InterfaceType(ComInterfaceType.InterfaceIsDual)]
public interface IApplication
{
    void AddAttachment(string inputPdf, string attachmentFilePath, string outputPdf);

    void AddAttachments(string inputPdf, object attachments, string outputPdf);

    object[] ExtractAttachment(object inputPdf);
}
