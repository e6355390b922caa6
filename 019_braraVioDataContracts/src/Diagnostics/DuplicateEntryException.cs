/*
 * Reports a duplicate entry, with Key holding the clashing id or name as text; the messages come
 * from resource strings.
 */
using System;
using System.Runtime.InteropServices;

namespace braraVio.Data.Contracts.Diagnostics
{
    /// <summary>
    /// Indicates that a duplicate entry has been encountered.
    /// </summary>
    [Serializable]
    [Guid("F1C5BDB6-0341-49DD-854C-F1688A269F0D")]
    [ComVisible(true)]
    public class DuplicateEntryException: OrgDataException
    {
        public string Key { get; }

        /// <summary>
        /// Key stays null with this constructor.
        /// </summary>
        public DuplicateEntryException() : base(message: Properties.Resources.Exception_DuplicateEntry) { }
        
        /// <summary>
        /// Both keyed constructors share one format string, so a Guid key and a name key read alike
        /// in the message.
        /// </summary>
        public  DuplicateEntryException(Guid objectId) : base(string.Format(
        format: Properties.Resources.Exception_DuplicateEntryWithId, arg0: objectId)) { Key = objectId.ToString();}

        public  DuplicateEntryException(string name) : base(string.Format(
        format: Properties.Resources.Exception_DuplicateEntryWithId, arg0: name)) { Key = name;}
        
    }
}
