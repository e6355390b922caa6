// Part of the Syncfusion stand-in (commercial library, not served): reads and writes a PDF's
// embedded files (the catalog's EmbeddedFiles name tree) with PDFsharp.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using PdfSharp.Pdf;
using PdfSharp.Pdf.Advanced;
using PdfSharp.Pdf.IO;
using Syncfusion.Pdf.Interactive;
using SharpDocument = PdfSharp.Pdf.PdfDocument;

namespace Syncfusion.Pdf;

internal static class EmbeddedFiles
{
    private static readonly Encoding Latin1 = Encoding.GetEncoding(28591);

    internal static PdfAttachmentCollection Read(SharpDocument document)
    {
        var result = new PdfAttachmentCollection();
        var names = Resolve(document.Internals.Catalog.Elements["/Names"]) as PdfDictionary;
        var tree = names == null ? null : Resolve(names.Elements["/EmbeddedFiles"]) as PdfDictionary;
        if (tree != null)
            ReadNode(tree, result);
        return result;
    }

    private static void ReadNode(PdfDictionary node, PdfAttachmentCollection result)
    {
        if (Resolve(node.Elements["/Names"]) is PdfArray pairs)
        {
            for (var i = 0; i + 1 < pairs.Elements.Count; i += 2)
            {
                if (Resolve(pairs.Elements[i + 1]) is not PdfDictionary spec) continue;
                var ef = Resolve(spec.Elements["/EF"]) as PdfDictionary;
                var file = ef == null ? null : (Resolve(ef.Elements["/UF"]) ?? Resolve(ef.Elements["/F"])) as PdfDictionary;
                if (file?.Stream == null) continue;

                var key = (pairs.Elements[i] as PdfString)?.Value;
                var name = spec.Elements.GetString("/UF");
                if (string.IsNullOrEmpty(name)) name = spec.Elements.GetString("/F");
                var parameters = Resolve(file.Elements["/Params"]) as PdfDictionary;
                var subtype = file.Elements.GetName("/Subtype");
                var relationship = spec.Elements.GetName("/AFRelationship");
                result.Add(new PdfAttachment(string.IsNullOrEmpty(name) ? key : name, file.Stream.UnfilteredValue)
                {
                    Description = spec.Elements.GetString("/Desc"),
                    MimeType = string.IsNullOrEmpty(subtype) ? null : subtype.Substring(1),
                    CreationDate = parameters?.Elements.GetDateTime("/CreationDate", default) ?? default,
                    ModificationDate = parameters?.Elements.GetDateTime("/ModDate", default) ?? default,
                    Relationship = Enum.TryParse(relationship.TrimStart('/'), out PdfAttachmentRelationship r)
                        ? r : PdfAttachmentRelationship.Unspecified
                });
            }
        }

        if (Resolve(node.Elements["/Kids"]) is PdfArray kids)
            foreach (var kid in kids.Elements)
                if (Resolve(kid) is PdfDictionary child)
                    ReadNode(child, result);
    }

    /// <summary>Writes the attachments as one name tree (sorted by name) and lists those that have
    /// a relationship in the catalog's /AF array.</summary>
    internal static void Write(SharpDocument document, PdfAttachmentCollection attachments)
    {
        if (attachments.Count == 0) return;

        var pairs = new PdfArray(document);
        var associated = new PdfArray(document);
        foreach (var attachment in attachments.OrderBy(a => a.FileName, StringComparer.Ordinal))
        {
            var data = attachment.Data;
            var parameters = new PdfDictionary(document);
            parameters.Elements["/Size"] = new PdfInteger(data.Length);
            if (attachment.CreationDate != default)
                parameters.Elements["/CreationDate"] = new PdfDate(attachment.CreationDate);
            if (attachment.ModificationDate != default)
                parameters.Elements["/ModDate"] = new PdfDate(attachment.ModificationDate);

            var file = new PdfDictionary(document);
            file.Elements["/Type"] = new PdfName("/EmbeddedFile");
            if (!string.IsNullOrEmpty(attachment.MimeType))
                file.Elements["/Subtype"] = new PdfName("/" + attachment.MimeType);
            file.Elements["/Params"] = parameters;
            file.CreateStream(data);
            document.Internals.AddObject(file);

            var files = new PdfDictionary(document);
            files.Elements["/F"] = file.Reference;
            files.Elements["/UF"] = file.Reference;
            var spec = new PdfDictionary(document);
            spec.Elements["/Type"] = new PdfName("/Filespec");
            spec.Elements["/F"] = new PdfString(attachment.FileName);
            spec.Elements["/UF"] = new PdfString(attachment.FileName, PdfStringEncoding.Unicode);
            if (!string.IsNullOrEmpty(attachment.Description))
                spec.Elements["/Desc"] = new PdfString(attachment.Description);
            spec.Elements["/EF"] = files;
            if (attachment.Relationship != PdfAttachmentRelationship.Unspecified)
            {
                spec.Elements["/AFRelationship"] = new PdfName("/" + attachment.Relationship);
            }
            document.Internals.AddObject(spec);

            pairs.Elements.Add(new PdfString(attachment.FileName, PdfStringEncoding.Unicode));
            pairs.Elements.Add(spec.Reference);
            if (attachment.Relationship != PdfAttachmentRelationship.Unspecified)
                associated.Elements.Add(spec.Reference);
        }

        var tree = new PdfDictionary(document);
        tree.Elements["/Names"] = pairs;
        document.Internals.AddObject(tree);
        document.Internals.Catalog.Names.Elements["/EmbeddedFiles"] = tree.Reference;
        if (associated.Elements.Count > 0)
            document.Internals.Catalog.Elements["/AF"] = associated;
    }

    /// <summary>
    /// PDFsharp writes its own XMP packet on every save, so the Factur-X description of the invoice
    /// (the first attachment with a relationship) is added by an incremental update that replaces
    /// the metadata stream object.
    /// </summary>
    internal static byte[] AddFacturXMetadata(byte[] pdf, PdfAttachmentCollection attachments, ZugferdConformanceLevel level)
    {
        var invoice = attachments.FirstOrDefault(a => a.Relationship != PdfAttachmentRelationship.Unspecified);
        if (invoice == null) return pdf;

        int objectNumber;
        string xmp;
        using (var saved = PdfReader.Open(new MemoryStream(pdf, false), PdfDocumentOpenMode.Import))
        {
            if (saved.Internals.Catalog.Elements["/Metadata"] is not PdfReference reference) return pdf;
            objectNumber = reference.ObjectNumber;
            xmp = Encoding.UTF8.GetString(((PdfDictionary)reference.Value).Stream.UnfilteredValue);
        }

        var description =
            "      <rdf:Description rdf:about=\"\" xmlns:fx=\"urn:factur-x:pdfa:CrossIndustryDocument:invoice:1p0#\">\n" +
            "        <fx:DocumentType>INVOICE</fx:DocumentType>\n" +
            $"        <fx:DocumentFileName>{System.Security.SecurityElement.Escape(invoice.FileName)}</fx:DocumentFileName>\n" +
            "        <fx:Version>1.0</fx:Version>\n" +
            $"        <fx:ConformanceLevel>{level.ToString().ToUpperInvariant()}</fx:ConformanceLevel>\n" +
            "      </rdf:Description>\n";
        // Only the fx description is inserted before the closing rdf:RDF tag. No PDF/A extension
        // schema declaring the fx properties is written, although PDF/A-3 requires one for
        // properties outside its predefined schemas.
        var packet = Encoding.UTF8.GetBytes(xmp.Replace("</rdf:RDF>", description + "    </rdf:RDF>"));

        // Incremental update: the new object, an xref section for it and a trailer pointing back.
        var text = Latin1.GetString(pdf);
        var previous = Regex.Match(text, @"startxref\s+(\d+)\s*%%EOF\s*$").Groups[1].Value;
        var start = text.LastIndexOf("trailer", StringComparison.Ordinal) + "trailer".Length;
        var trailer = text.Substring(start, text.LastIndexOf("startxref", StringComparison.Ordinal) - start).Trim();
        trailer = Regex.Replace(trailer, @"/Prev\s+\d+", "");
        trailer = "<</Prev " + previous + trailer.Substring(2);

        using var output = new MemoryStream();
        output.Write(pdf, 0, pdf.Length);
        Append(output, "\n");
        var offset = output.Length;
        Append(output, $"{objectNumber} 0 obj\n<</Type/Metadata/Subtype/XML/Length {packet.Length}>>\nstream\n");
        output.Write(packet, 0, packet.Length);
        Append(output, "\nendstream\nendobj\n");
        var xref = output.Length;
        Append(output, $"xref\n0 1\n0000000000 65535 f \n{objectNumber} 1\n{offset:D10} 00000 n \n" +
                       $"trailer\n{trailer}\nstartxref\n{xref}\n%%EOF\n");
        return output.ToArray();
    }

    private static void Append(Stream stream, string text)
    {
        var bytes = Latin1.GetBytes(text);
        stream.Write(bytes, 0, bytes.Length);
    }

    private static PdfItem Resolve(PdfItem item) => item is PdfReference reference ? reference.Value : item;
}
