/*
 * General exception type behind IOrgException. Init returns a new OrgException that carries the
 * message and does not change the instance it is called on.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.Common.Exceptions;
using System;

namespace braraVio.Outlook.Synchronisation.Common.Exceptions
{
    class OrgException : Exception, IOrgException
    {
        public OrgException() : base()
        {
        }

        public OrgException(string message) : base(message)
        {
        }

        public IOrgErrorsAndWarnings Init(string message)
        {
            return new OrgException(message);
        }
    }
}
