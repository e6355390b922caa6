/*
 * Warning counterpart of IOrgException, with the same message-only Init method.
 */
using System.Runtime.Serialization;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Common.Exceptions
{
    public interface IWarning : IOrgErrorsAndWarnings, ISerializable
    {
        IOrgErrorsAndWarnings Init(string message);
    }
}
