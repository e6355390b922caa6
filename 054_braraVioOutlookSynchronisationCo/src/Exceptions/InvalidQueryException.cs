/*
 * Exception for an element of some data type that does not answer a query, exposed through
 * IInvalidQueryException. Init builds and returns a new instance that holds the message, data type
 * and query, and leaves the instance it is called on unchanged.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.Common.Exceptions;
using System;
using System.Runtime.Serialization;

namespace braraVio.Outlook.Synchronisation.Common.Exceptions
{
    [Serializable]
    class InvalidQueryException : Exception, IInvalidQueryException
    {
        public InvalidQueryException()
        {
        }

        public InvalidQueryException(string message, string dataType, string query) : this(message)
        {
            DataType = dataType;
            Query = query;
        }

        public InvalidQueryException(string message) : base(message)
        {
        }

        public InvalidQueryException(string message, Exception inner) : base(message, inner)
        {
        }

        protected InvalidQueryException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }

        public IOrgErrorsAndWarnings Init(string message, string dataType = null, string query = null)
        {
            return new InvalidQueryException(message, dataType, query);
        }

        public string Query { get; set; }
        public string DataType { get; set; }

        /// <summary>
        /// Ignores any message passed to a constructor and builds the text only from DataType and
        /// Query. When both are null this gives Element of type '' does not respond to query ''.
        /// </summary>
        public override string Message
        {
            get
            {
                return $"Element of type '{DataType}' does not respond to query '{Query}'.";
            }
        }
    }
}
