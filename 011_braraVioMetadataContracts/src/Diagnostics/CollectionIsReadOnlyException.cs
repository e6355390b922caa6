/*
 * Serializable, COM-visible data exception with no message of its own and no extra state, built
 * only through the base's parameterless constructor.
 */
using System;
using System.Runtime.InteropServices;
using braraVio.Data.Contracts.Diagnostics;

namespace braraVio.Metadata.Contracts.Diagnostics
{
    [Serializable]
    [ComVisible(true)]
    public class CollectionIsReadOnlyException : OrgDataException
    {
        public CollectionIsReadOnlyException() : base()
        {
        }
    }
}
