/*
 * Data exception for a login attempt when a user is already logged in, optionally naming that user
 * in both the message and a settable property.
 */
using System;
using System.Runtime.InteropServices;
using braraVio.Data.Contracts.Diagnostics;

namespace braraVio.Metadata.Contracts.Diagnostics
{
    [Serializable]
    [ComVisible(true)]
    public class DuplicateLoginException : OrgDataException
    {
        public string Username { get; set; }

        public DuplicateLoginException() : base("A user is already logged in to the facade!")
        {
        }

        /// <summary>
        /// Concatenation turns a null username into an empty string, giving "User  is already
        /// logged in to the facade!".
        /// </summary>
        public DuplicateLoginException(string username) : base("User " + username + " is already logged in to the facade!")
        {
            Username = username;
        }
    }
}
