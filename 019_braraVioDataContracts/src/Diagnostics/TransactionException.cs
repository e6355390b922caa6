/*
 * Reports a failed transaction with a fixed message and can wrap the underlying exception as
 * InnerException.
 */
using System;
using System.Runtime.InteropServices;

namespace braraVio.Data.Contracts.Diagnostics
{
    [Serializable]
    [ComVisible(true)]
    public class TransactionException : OrgDataException
    {
        public TransactionException() : base(message: "FAILED on a transaction!") { }
        public TransactionException(Exception innerEx) : base(message: "FAILED on a transaction! See inner exception for details.", innerEx) { }

    }
}
