/*
 * Exception type for export failures. The overloads that take an inner exception prefix the
 * message: "x" becomes "Importer FAILED:" followed by a tab and "x". The message-only overload
 * keeps the text as given.
 */
using System;
using System.Runtime.InteropServices;

namespace braraVio.Core.MetadataExport.Diagnostics
{
    [Serializable]
    [ComVisible(true)]
    public class ExporterException : Exception
    {
        public ExporterException()
            : base()
        { /* Nop */ }

        public ExporterException(Exception innerException)
            : base("Importer FAILED", innerException)
        { /* Nop */ }

        public ExporterException(string message)
            : base(message)
        { /* Nop */ }
        
        public ExporterException(string message, Exception innerException)
            : base(string.Format("Importer FAILED:\t{0}", message), innerException)
        { /* Nop */ }
    }
}
