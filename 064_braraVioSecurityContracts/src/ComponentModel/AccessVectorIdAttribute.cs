/*
 * Marks a class, interface, property or method with the Guid of the object that access is checked
 * against. It also holds the access mode required, which stays Read unless the two-argument
 * constructor sets it.
 */
using braraVio.Data.Contracts.ComponentModel;
using System;

namespace braraVio.Security.Contracts.ComponentModel
{
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Property | AttributeTargets.Method | AttributeTargets.Interface)]
    public class AccessVectorIdAttribute : Attribute
    {

        public Guid ReferenceObjectId { get; }

        public AccessMode AccessMode { get; } = AccessMode.Read;

        public AccessVectorIdAttribute(string referenceObjectId)
        {

            // A string that does not parse as a Guid, including null or empty, throws an
            // ArgumentException without a message.
            if (!Guid.TryParse(referenceObjectId, out Guid result))
            {
                throw new ArgumentException();
            }

            ReferenceObjectId = result;
        }

        public AccessVectorIdAttribute(string referenceObjectId, AccessMode accessMode)
        {

            if (!Guid.TryParse(referenceObjectId, out Guid result))
            {
                throw new ArgumentException();
            }

            AccessMode = accessMode;
            ReferenceObjectId = result;
        }
    }
}
