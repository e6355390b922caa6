/*
 * Reads a PDF from a byte array and collects its embedded files from three places in turn: the
 * catalog's EmbeddedFiles name tree, the catalog's AF array, and FileAttachment annotations on
 * each page. Each file specification found is handed to AddAttachmentFromFileSpec, which appends
 * one six-element row to a shared result list. A file referenced from more than one place yields
 * more than one row, since nothing removes duplicates. A PDF with no attachments gives an empty
 * list.
 */
namespace braraVio.Tools.Pdf.Library.Extract
{
    using Contracts.Library.Extract;

    using PdfSharp.Pdf;
    using PdfSharp.Pdf.Advanced;
    using PdfSharp.Pdf.IO;

    using Shared.Extensions.Strings;

    using System;
    using System.Collections.Generic;
    using System.IO;

    #region Using Directives

    #endregion

    internal class PdfExtractor : IPdfExtractor
    {
        #region Public Methods and Operators

        /// <summary>
        /// Rows follow the order of the three sources, so name-tree entries come first and
        /// annotation entries last.
        /// </summary>
        public IEnumerable<object[]> ExtractAttachments(byte[] pdfBytes)
        {
            var result = new List<object[]>();

            // The stream wraps the caller's array without write access, and Import mode only reads
            // the document.
            using (var ms = new MemoryStream(pdfBytes, false))
            using (var doc = PdfReader.Open(ms, PdfDocumentOpenMode.Import))
            {
                // 1. Names/EmbeddedFiles (Legacy / Name Tree)
                var catalog = doc.Internals.Catalog;
                // The Names entry may be a direct dictionary or a reference; AsDictionary resolves
                // both and yields null for anything else.
                if (catalog.Elements.TryGetValue("/Names", out var namesObj))
                {
                    var namesDict = AsDictionary(namesObj);
                    if (namesDict != null && namesDict.Elements.TryGetValue("/EmbeddedFiles", out var efObj))
                    {
                        var embeddedFilesDict = AsDictionary(efObj);
                        if (embeddedFilesDict != null)
                        {
                            // The whole tree is flattened into name/spec pairs first, then each
                            // pair is turned into a row.
                            var flattened = new List<(string Name, PdfDictionary FileSpec)>();
                            CollectFromNameTree(embeddedFilesDict, flattened);

                            foreach (var (name, fileSpec) in flattened)
                            {
                                AddAttachmentFromFileSpec(result, fileSpec, name);
                            }
                        }
                    }
                }

                // 2. Catalog AF (PDF 2.0)
                if (catalog.Elements.TryGetValue("/AF", out var afObj))
                {
                    var afArray = AsArray(afObj);
                    if (afArray != null)
                    {
                        foreach (var item in afArray.Elements)
                        {
                            var fileSpec = AsDictionary(item);
                            if (fileSpec != null)
                            {
                                // The name comes from UF, then F, and falls back to "unnamed".
                                string ufName = GetFileSpecName(fileSpec);
                                AddAttachmentFromFileSpec(result, fileSpec, ufName);
                            }
                        }
                    }
                }

                // 3. Page Annotations (FileAttachment) - for completeness
                foreach (var page in doc.Pages)
                {
                    if (page.Elements.TryGetValue("/Annots", out var annotsObj))
                    {
                        var annots = AsArray(annotsObj);
                        if (annots != null)
                        {
                            foreach (var item in annots.Elements)
                            {
                                var annot = AsDictionary(item);
                                if (annot != null && annot.Elements.GetString("/Subtype") == "/FileAttachment")
                                {
                                    // The typed lookup is tried first; the fallback resolves the
                                    // raw FS value through AsDictionary.
                                    var fileSpec = annot.Elements.GetDictionary("/FS") ?? AsDictionary(annot.Elements.TryGetValue("/FS", out var fsObj) ? fsObj : null);
                                    if (fileSpec != null)
                                    {
                                        string ufName = GetFileSpecName(fileSpec);
                                        AddAttachmentFromFileSpec(result, fileSpec, ufName);
                                    }
                                }
                            }
                        }
                    }
                }
            }

            return result;
        }

        #endregion

        #region Methods

        /// <summary>
        /// Returns the dictionary itself or the target of a reference. A null item or any other
        /// type gives null.
        /// </summary>
        private static PdfDictionary AsDictionary(PdfItem item)
        {
            if (item is PdfDictionary dict) return dict;
            if (item is PdfReference reference) return reference.Value as PdfDictionary;
            return null;
        }

        /// <summary>
        /// PDFsharp's GetString gives "" for a missing key, so an empty UF falls back to F.
        /// </summary>
        private static string GetFileSpecName(PdfDictionary fileSpec)
        {
            var name = fileSpec.Elements.GetString("/UF");
            if (string.IsNullOrEmpty(name)) name = fileSpec.Elements.GetString("/F");
            // For example, a spec with an empty UF and an F of "a.txt" gives "a.txt"; with neither
            // it gives "unnamed".
            return string.IsNullOrEmpty(name) ? "unnamed" : name;
        }

        /// <summary>
        /// Same resolution as AsDictionary, for arrays.
        /// </summary>
        private static PdfArray AsArray(PdfItem item)
        {
            if (item is PdfArray arr) return arr;
            if (item is PdfReference reference) return reference.Value as PdfArray;
            return null;
        }

        /// <summary>
        /// Walks a name tree depth-first. Each node's Names array holds alternating keys and
        /// values, and Kids holds child nodes. Pairs are appended in document order, with a node's
        /// own pairs before those of its kids.
        /// </summary>
        private static void CollectFromNameTree(PdfDictionary node, List<(string Name, PdfDictionary FileSpec)> output)
        {
            if (node.Elements.TryGetValue("/Names", out var namesObj))
            {
                var namesArray = AsArray(namesObj);
                if (namesArray != null)
                {
                    // The i + 1 bound skips a trailing key with no value. With 5 elements, pairs
                    // (0,1) and (2,3) are read and element 4 is ignored.
                    for (int i = 0; i + 1 < namesArray.Elements.Count; i += 2)
                    {
                        var nameObj = namesArray.Elements[i];
                        // Keys that are neither strings nor names are recorded as "unnamed".
                        var name = nameObj is PdfString pdfString ? pdfString.Value :
                                   nameObj is PdfName pdfName ? pdfName.Value : "unnamed";

                        // Values that do not resolve to a dictionary are skipped, and so is their
                        // key.
                        var fileSpec = AsDictionary(namesArray.Elements[i + 1]);
                        if (fileSpec != null)
                        {
                            output.Add((name, fileSpec));
                        }
                    }
                }
            }

            // A node with both Names and Kids contributes its own pairs and its children's.
            if (node.Elements.TryGetValue("/Kids", out var kidsObj))
            {
                var kids = AsArray(kidsObj);
                if (kids != null)
                {
                    foreach (var kidItem in kids.Elements)
                    {
                        var kid = AsDictionary(kidItem);
                        if (kid != null)
                        {
                            CollectFromNameTree(kid, output);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Builds the row [fileName, bytes, extension, size, creation date, modification date]. A
        /// spec is silently skipped when it has no EF dictionary, no UF or F stream in it, or no
        /// stream data.
        /// </summary>
        private static void AddAttachmentFromFileSpec(List<object[]> result, PdfDictionary fileSpec, string fileName)
        {
            var ef = fileSpec.Elements.GetDictionary("/EF") ?? AsDictionary(fileSpec.Elements.TryGetValue("/EF", out var efObj) ? efObj : null);
            if (ef == null) return;

            // The UF stream is preferred; F is used only when UF is absent or does not resolve.
            var stmDict = AsDictionary(ef.Elements.TryGetValue("/UF", out var ufObj) ? ufObj : null) ??
                          AsDictionary(ef.Elements.TryGetValue("/F", out var fObj) ? fObj : null);
            if (stmDict == null) return;

            var stream = stmDict.Stream;
            if (stream == null) return;

            // UnfilteredValue gives the decoded bytes. The size starts as their length, and both
            // dates start as DateTime.MinValue until overridden.
            var bytes = stream.UnfilteredValue ?? Array.Empty<byte>();
            long fileSize = bytes.Length;
            var creationDate = DateTime.MinValue;
            var modDate = DateTime.MinValue;

            var paramsDict = stmDict.Elements.GetDictionary("/Params") ?? AsDictionary(stmDict.Elements.TryGetValue("/Params", out var paramsObj) ? paramsObj : null);

            if (paramsDict != null)
            {
                // Size replaces the byte length only when it is a PDF integer, so a declared Size
                // of 2048 is reported even if the decoded bytes differ.
                if (paramsDict.Elements.TryGetValue("/Size", out var sizeObj))
                {
                    if (sizeObj is PdfInteger pdfSize)
                        fileSize = pdfSize.Value;
                }

                // Dates are taken only from string values and converted with ParsePdfDate.
                if (paramsDict.Elements.TryGetValue("/CreationDate", out var crObj))
                {
                    if (crObj is PdfString pdfString)
                        creationDate = pdfString.Value.ParsePdfDate();
                }

                if (paramsDict.Elements.TryGetValue("/ModDate", out var modObj))
                {
                    if (modObj is PdfString pdfString)
                        modDate = pdfString.Value.ParsePdfDate();
                }
            }
            else
            {
                // Fallback to general dates in fileSpec if available
                if (fileSpec.Elements.TryGetValue("/CreationDate", out var crObj))
                {
                    if (crObj is PdfString pdfString)
                        creationDate = pdfString.Value.ParsePdfDate();
                }
                if (fileSpec.Elements.TryGetValue("/ModDate", out var modObj))
                {
                    if (modObj is PdfString pdfString)
                        modDate = pdfString.Value.ParsePdfDate();
                }
            }

            // The extension comes from fileName, or from the spec's UF or F when fileName is
            // empty. For example, "report.pdf" gives ".pdf" and a name without a dot gives "".
            string extension = Path.GetExtension(string.IsNullOrEmpty(fileName) ? fileSpec.Elements.GetString("/UF") ?? fileSpec.Elements.GetString("/F") ?? "" : fileName);

            // The element order is what callers index into, so changing it changes how every row
            // is read.
            result.Add([fileName, bytes, extension, fileSize, creationDate, modDate]);
        }
        #endregion
    }
}
