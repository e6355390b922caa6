/*
 * Fixed-message exception for reading database state while no session is open.
 */
using System;

namespace braraVio.OrgDataFacade.Diagnostics
{
    public class NoDatabaseSessionException : Exception
    {
        public NoDatabaseSessionException() : base("No OrgDB database session exists!")
        {
        }
    }
}
