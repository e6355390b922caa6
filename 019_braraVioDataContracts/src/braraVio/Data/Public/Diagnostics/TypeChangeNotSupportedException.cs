using System;
using System.Runtime.Serialization;

namespace braraVio.Data.Public.Diagnostics
{
	/// <summary>
	/// A <see cref="NotSupportedException"/> thrown when a <see cref="IDataEntityBase"/> is attempted to be converted to another type.
	/// </summary>
	public class TypeChangeNotSupportedException : NotSupportedException
	{
		/// <summary>
		/// Derives straight from NotSupportedException rather than OrgDataException, so handlers
		/// that catch OrgDataException do not see it.
		/// </summary>
		public TypeChangeNotSupportedException()
		{
		}
		public TypeChangeNotSupportedException(string message) : base(message)
		{
		}
		public TypeChangeNotSupportedException(string message, Exception innerException) : base(message, innerException)
		{
		}
		/// <summary>
		/// Deserialization constructor; it passes everything to the base and restores no extra
		/// state.
		/// </summary>
		public TypeChangeNotSupportedException(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}
	}
}
