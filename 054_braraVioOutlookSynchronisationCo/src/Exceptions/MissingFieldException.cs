/*
 * Exception for a field that a table lacks. Only the (tableName, fieldName) constructor fills
 * TableName and FieldName; the other constructors leave both null.
 */
using System;
using System.Runtime.Serialization;

namespace braraVio.Outlook.Synchronisation.Common.Exceptions
{
    [Serializable]
    public class MissingFieldException : Exception
    {
        public MissingFieldException()
        {
        }

        public MissingFieldException(string message) : base(message)
        {
        }

        public MissingFieldException(string message, Exception inner) : base(message, inner)
        {
        }

        /// <summary>
        /// Builds the message from both names. For example, ("Contacts", "Email") gives Table
        /// 'Contacts' does not contain field 'Email'.
        /// </summary>
        public MissingFieldException(string tableName, string fieldName) : base($"Table '{tableName}' does not contain field '{fieldName}'.")
        {
            TableName = tableName;
            FieldName = fieldName;
        }

        protected MissingFieldException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }

        public string TableName { get; set; }
        public string FieldName { get; set; }
    }
}
