/*
 * Mutable record for one document row read by ExternalDocumentProvider or, when ExceptionOccurred
 * is set, for the exception that stopped the read.
 */
using System;

namespace braraVio.Preview.ExternalDocuments
{
    public class DocumentProperty
    {
        public String FilePath { get; set; }
        public DateTime CreationTime { get; set; }
        public DateTime ModificationTime { get; set; }
        public String FieldName { get; set; }
        public bool IsLinked { get; set; }
        public Exception Exception { get; set; }
        public Boolean ExceptionOccurred { get; set; }
        public string TypeDisplayName { get; set; }
        public bool IsUrl { get; set; }
    }
}
