/*
 * Immutable description of one attachment with its bytes, extension, size and UTC times; the
 * constructor sets every value once and all setters are private.
 */
using braraVio.Interop.DbServer;
using System;

namespace braraVio.Preview.Models.DTO
{
    public sealed class PdfAttachment
    {
        /// <summary>
        /// Null strings and null data become empty values so readers need no null checks; userType
        /// is stored as given and may stay null.
        /// </summary>
        public PdfAttachment(String fieldName, String subject, Byte[] data, String fileExtension, Int64 fileSize, DateTime creationTimeUtc, DateTime modificationTimeUtc, String userType)
        {
            FieldName = fieldName ?? String.Empty;
            Subject = subject ?? string.Empty;
            Data = data ?? new Byte[]{};
            FileExtension = fileExtension ?? String.Empty;
            // The file size is stored as passed and is not derived from the length of Data.
            FileSize = fileSize;
            CreationTimeUtc = creationTimeUtc;
            ModificationTimeUtc = modificationTimeUtc;
            UserType = userType;
        }

        public String FieldName
        {
            get;
            private set;
        }

        public String Subject
        {
            get;
            private set;
        }

        public Byte[] Data
        {
            get;
            private set;
        }

        public String FileExtension
        {
            get;
            private set;
        }

        public Int64 FileSize
        {
            get;
            private set;
        }

        public DateTime CreationTimeUtc
        {
            get;
            private set;
        }

        public DateTime ModificationTimeUtc
        {
            get;
            private set;
        }
        
        /// <summary>
        /// Fixed to the packed document type for every instance, whatever the constructor received.
        /// </summary>
        public OrgDbDocTypesEnum Type
        {
            get
            {
                return OrgDbDocTypesEnum.OrgDbDocTypePacked;
            }
        }

        public string UserType
        {
            get;
            private set;
        }
    }
}
