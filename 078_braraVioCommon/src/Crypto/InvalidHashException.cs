/*
 * An exception for a stored password hash that can't be parsed or doesn't match its declared
 * layout, offering the three standard exception constructors.
 */
using System;

namespace braraVio.Common.Crypto
{
    public class InvalidHashException : Exception
    {
        #region Constructors and Destructors

        public InvalidHashException()
            : base()
        {
        }

        public InvalidHashException(string message)
            : base(message)
        {
        }

        public InvalidHashException(string message, Exception inner)
            : base(message, inner)
        {
        }
        #endregion
    }
}
