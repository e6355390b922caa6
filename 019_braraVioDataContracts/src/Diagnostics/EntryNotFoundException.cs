using System;
using System.Runtime.InteropServices;

namespace braraVio.Data.Contracts.Diagnostics
{
    /// <summary>
    /// A <see cref="OrgDataException"/> thrown when trying to locate an entry that couldn't be found in the database... in another entry list!
    /// </summary>
    public class EntryNotFoundException : OrgDataException
    {
        /// <summary>
        /// These ids and name are set only through property setters; neither constructor fills
        /// them.
        /// </summary>
        public Guid EntityObjectId { get; set; }
        public Guid EntryObjectId { get; set; }
        public String Name { get; set; }

        public EntryNotFoundException() { }
        public EntryNotFoundException(string message) : base(message) { }
    }
}
