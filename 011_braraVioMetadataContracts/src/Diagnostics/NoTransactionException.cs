/*
 * COM-visible, serializable data exception whose message is fixed and says no transaction is in
 * progress.
 */
using System;
using System.Runtime.InteropServices;
using braraVio.Data.Contracts.Diagnostics;

namespace braraVio.Metadata.Contracts.Diagnostics
{
    [Serializable]
    [ComVisible(true)]
    public class NoTransactionException : OrgDataException
    {
        public NoTransactionException() : base("FAILED: there is NO transaction in progress!")
        {
        }
    }
}
