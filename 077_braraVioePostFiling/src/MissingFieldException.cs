/*
 * Exception for a table that lacks a named field. It offers the standard exception constructors
 * plus one that also records the table and field names.
 */
using System;
using System.Runtime.Serialization;

namespace braraVio.ePost.Filing
{
	[Serializable]
	public class MissingFieldException : Exception
	{
		public MissingFieldException() { }
		public MissingFieldException(string message) : base(message) { }
		public MissingFieldException(string message, Exception inner) : base(message, inner) { }
		protected MissingFieldException(
		  SerializationInfo info,
		  StreamingContext context) : base(info, context) { }

		/// <summary>
		/// The message is built from both names, e.g. ("Orders", "Date") gives "Table 'Orders' does
		/// not contain field 'Date'."
		/// </summary>
		public MissingFieldException(string tableName, string fieldName)
			: base(string.Format("Table '{0}' does not contain field '{1}'.", tableName, fieldName))
		{
			TableName = tableName;
			FieldName = fieldName;
		}

		public string TableName { get; set; }

		public string FieldName { get; set; }
	}
}
