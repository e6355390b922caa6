/*
 * Signals that a transaction was requested while one was already in progress; it carries a fixed
 * message only.
 */
using System;
using System.Runtime.InteropServices;

namespace braraVio.Data.Contracts.Diagnostics
{
    [Serializable]
    [ComVisible(true)]
    public class TransactionInProgressException : OrgDataException
    {
        public TransactionInProgressException() : base(message: "There is already a transaction in progress!") { }
    }
}
