/*
 * Copies every page of a source PDF into a new PDF, attaches the given files and, when any of them
 * is an XML e-invoice, saves the result with the configured PDF and ZUGFeRD conformance levels.
 * EmbedAttachments reads all attachment settings once through GetMetaData and calls IsInvoice
 * twice: first to choose the document's conformance, then for each file to choose its attachment
 * form. Attaching an invoice sets HasInvoice, which gates the ZUGFeRD level set just before
 * saving.
 */
using braraVio.Tools.Pdf.Contracts.Infrastructure.Embed;
using braraVio.Tools.Pdf.Contracts.Models.Config;
using braraVio.Tools.Pdf.Shared.Extensions;
using System.IO;
using System.Linq;
using System.Xml;
using Syncfusion.Pdf;
using Syncfusion.Pdf.Interactive;
using Syncfusion.Pdf.Parsing;

namespace braraVio.Tools.Pdf.Infrastructure.Embed;

internal class OrgPdfInserter(IMetadataSection metadataSection)
    : IOrgPdfInserter
{
    #region Props

    private bool _hasInvoice;

    private bool HasInvoice
    {
        get => _hasInvoice;
        set
        {
            if (Equals(_hasInvoice, value)) return;
            _hasInvoice = value;
        }
    }

    #endregion

    #region Void

    void IOrgPdfInserter.EmbedAttachments(string source, string target, params string[] attachments)
    {
        GetMetaData(out var tempConformance, out var tempZugFerdConformanceLevel, out var tempFileName,
            out var tempRelationship, out var tempDescription, out var tempMimeType);

        // The conformance level is a PdfDocument constructor argument, so invoices are detected
        // before the document exists. With no invoice among the attachments, the enum's zero value
        // is passed.
        var conformance = attachments.Any(IsInvoice) ? tempConformance : 0;
        using var loadedDocument = new PdfLoadedDocument(source) {EnableMemoryOptimization = true};
        using var document = new PdfDocument(conformance) {EnableMemoryOptimization = true};
        for (var i = 0; i < loadedDocument.Pages.Count; i++)
            document.ImportPage(loadedDocument, i);

        // Streams are collected rather than disposed in each iteration. The finally disposes them
        // only after Save, even when opening a later file or saving throws.
        var streams = new List<FileStream>();
        try
        {
            foreach (var item in attachments)
            {
                var stream = new FileStream(item, FileMode.Open, FileAccess.Read);
                streams.Add(stream);
                if (IsInvoice(item))
                {
                    // Invoice attachments take their name, relationship, description and MIME type
                    // from configuration, so every invoice file is added under the same configured
                    // name.
                    var pdfAttachment = new PdfAttachment(tempFileName, stream)
                    {
                        Relationship = tempRelationship,
                        ModificationDate = DateTime.Now,
                        Description = tempDescription,
                        MimeType = tempMimeType
                    };
                    document.Attachments.Add(pdfAttachment);
                    HasInvoice = true;
                }
                else
                {
                    // Other files keep their own name. For example, C:\docs\terms.pdf is attached
                    // as "terms.pdf" with the description "Attachment: terms".
                    var fileNameWithExtension = Path.GetFileName(item);
                    var fileName = Path.GetFileNameWithoutExtension(item);
                    var pdfAttachment = new PdfAttachment(fileNameWithExtension, stream)
                    {
                        ModificationDate = DateTime.Now,
                        Description = $"Attachment: {fileName}"
                    };
                    document.Attachments.Add(pdfAttachment);
                }
            }

            // The ZUGFeRD level is applied only after at least one invoice attachment was added.
            if (HasInvoice)
                document.ZugferdConformanceLevel = tempZugFerdConformanceLevel;

            document.Save(target);
        }
        finally
        {
            streams.ForEach(s => s.Dispose());
        }
    }

    #endregion

    #region Functions

    /// <summary>
    /// Each enum value comes from the section setting passed through GetEnum, with that setting
    /// cast to the enum as the argument. The strings are copied as they stand.
    /// </summary>
    private void GetMetaData(
        out PdfConformanceLevel conformance,
        out ZugferdConformanceLevel zugFerdConformanceLevel,
        out string fileName,
        out PdfAttachmentRelationship relationship,
        out string description,
        out string mimeType)
    {
        conformance = metadataSection.PdfConformanceLevel.GetEnum(
            (PdfConformanceLevel)metadataSection.PdfConformanceLevel);

        zugFerdConformanceLevel = metadataSection.ZugferdConformanceLevel.GetEnum(
            (ZugferdConformanceLevel)metadataSection.ZugferdConformanceLevel);

        fileName = metadataSection.FileName;

        relationship = metadataSection.PdfAttachmentRelationship.GetEnum(
            (PdfAttachmentRelationship)metadataSection.PdfAttachmentRelationship);

        description = metadataSection.Description;

        mimeType = metadataSection.MimeType;
    }

    private static bool IsInvoice(string path)
    {
        // Files without an .xml extension (any letter case) are rejected without being opened.
        if (!string.Equals(Path.GetExtension(path), ".xml", StringComparison.OrdinalIgnoreCase))
            return false;

        using var stream = File.OpenRead(path);
        var settings = new XmlReaderSettings
        {
            DtdProcessing = DtdProcessing.Prohibit,
            IgnoreComments = true,
            IgnoreWhitespace = true
        };
        // DTDs are prohibited. MoveToContent skips the declaration, comments and whitespace to
        // reach the root element, and an XmlException from malformed XML is not caught here.
        using var reader = XmlReader.Create(stream, settings);
        reader.MoveToContent();
        var local = reader.LocalName;
        var ns = reader.NamespaceURI;

        // UBL check: for example, a root "Invoice" in namespace
        // "urn:oasis:names:specification:ubl:schema:xsd:Invoice-2" returns true.
        if (local is "Invoice" or "CreditNote" &&
            ns.Contains("urn:oasis:names:specification:ubl:schema:xsd", StringComparison.OrdinalIgnoreCase))
            return true;

        // Cross Industry Invoice check: for example, a root "CrossIndustryInvoice" or any
        // namespace containing "uncefact" returns true.
        return
            local.Contains("CrossIndustryInvoice", StringComparison.OrdinalIgnoreCase) ||
            ns.Contains("uncefact", StringComparison.OrdinalIgnoreCase) ||
            ns.Contains("CrossIndustryInvoice", StringComparison.OrdinalIgnoreCase);
    }

    #endregion
}
