/*
 * Sealed exception type behind IWarning. Init does not alter the current instance; it returns a
 * new Warning that carries the message.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.Common.Exceptions;
using System;

namespace braraVio.Outlook.Synchronisation.Common.Exceptions
{
    sealed class Warning : Exception, IWarning
    {
        public Warning()
        {
        }

        public Warning(string message) : base(message)
        {
        }

        public IOrgErrorsAndWarnings Init(string message)
        {
            return new Warning(message);
        }
    }
}
