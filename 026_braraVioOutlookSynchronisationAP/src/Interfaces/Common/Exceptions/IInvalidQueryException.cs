/*
 * Serializable query error; Init sets the message and, optionally, the data type and query, then
 * returns an IOrgErrorsAndWarnings.
 */
using System.Runtime.Serialization;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Common.Exceptions
{
    public interface IInvalidQueryException : IOrgErrorsAndWarnings, ISerializable
    {
        IOrgErrorsAndWarnings Init(string message, string dataType = null, string query = null);
    }
}
