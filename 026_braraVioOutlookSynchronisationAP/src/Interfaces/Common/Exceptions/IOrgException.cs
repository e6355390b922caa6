/*
 * Serializable error type set up by its message alone through Init, which returns an
 * IOrgErrorsAndWarnings.
 */
using System.Runtime.Serialization;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Common.Exceptions
{
    public interface IOrgException : IOrgErrorsAndWarnings, ISerializable
    {
        IOrgErrorsAndWarnings Init(string message);
    }
}
