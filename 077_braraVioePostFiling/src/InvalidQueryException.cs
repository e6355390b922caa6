/*
 * Exception for a query that an element of a given data type cannot answer. Its text is always
 * built from DataType and Query.
 */
using System;
using System.Runtime.Serialization;

namespace braraVio.ePost.Filing
{
	[Serializable]
	public class InvalidQueryException : Exception
	{
		public InvalidQueryException () { }

		public InvalidQueryException(string dataType, string query)
		{
			DataType = dataType;
			Query = query;
		}

		public InvalidQueryException(string message) : base(message) { }

		public InvalidQueryException(string message, Exception inner) : base(message, inner) { }

		protected InvalidQueryException(SerializationInfo info, StreamingContext context) : base(info, context) { }

		public string Query { get; set; }

		public string DataType { get; set; }

		/// <summary>
		/// The message is computed for every constructor. Null values format as empty text, e.g.
		/// DataType "Folder" with Query null gives "Element of type 'Folder' does not respond to
		/// query ''."
		/// </summary>
		public override string Message
		{
			get { return string.Format("Element of type '{0}' does not respond to query '{1}'.", DataType, Query); }
		}
	}
}
