using System;
using System.Runtime.InteropServices;

namespace braraVio.Data.Contracts.Diagnostics
{
    /// <summary>
    /// This serves a general purpose error exception that can be thrown from the data layer
    /// to indicate the caller that an error that indicates the caller (Contextss) transaction cannot be successful and need be rolled back.
    /// </summary>
    /// 
    [Serializable]
    [ComVisible(true)]
    public class UnexpectedErrorException: OrgDataException
    {
        #region Properties
        /// <summary>
        /// Neither constructor sets this, so it stays 0 unless the thrower assigns it.
        /// </summary>
        public int ErrorCode { get; set; }
        #endregion

        #region Constructors
        public UnexpectedErrorException() : base(message: Properties.Resources.Exception_UnexpectedError) { }
        /// <summary>
        /// Wraps the caller's text in a resource format instead of using it as the message
        /// directly.
        /// </summary>
        public UnexpectedErrorException(string message) : base(message: string.Format(format: Properties.Resources.Exception_UnexpectedErrorWithMessage, arg0: message)) { }
        #endregion
    }
}
