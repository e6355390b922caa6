/*
 * Declares a JSON-serializable error record whose members are marked DataMember. The error id,
 * reason code and field id are nullable.
 */
using System.Runtime.Serialization;
using braraVio.Common.Contracts.Json;
using braraVio.Data.Contracts.ComponentModel;

namespace braraVio.Data.Contracts
{
    public interface IErrorDescriptor : IJsonSerializable<IErrorDescriptor>
    {
        [DataMember]
        int? ErrorId { get; }
        [DataMember]
        int? ErrorReasonCode { get; }
        [DataMember]
        System.Guid? FieldObjectId { get; }
        [DataMember]
        string Message { get; }
        [DataMember]
        ErrorSeverity Severity { get; }
		
    }
}
