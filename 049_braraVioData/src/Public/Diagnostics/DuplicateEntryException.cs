/*
 * Reports a duplicate entry and records its key, either the Guid as text or the name, depending on
 * which constructor built it.
 */
using System;
using System.Runtime.InteropServices;

namespace braraVio.Data.Public.Diagnostics
{
    [Serializable]
    [Guid("F1C5BDB6-0341-49DD-854C-F1688A269F0D")]
    [ComVisible(true)]
    public class DuplicateEntryException : OrgDataException
    {
        /// <summary>
        /// With this constructor Key stays null.
        /// </summary>
        public DuplicateEntryException() : base(Properties.Resources.Exception_DuplicateEntry) { }

        public DuplicateEntryException(Guid objectId) :
            base(String.Format(Properties.Resources.Exception_DuplicateEntryWithId, objectId))
        {
            Key = objectId.ToString();
        }

        public DuplicateEntryException(string name) :
            base(String.Format(Properties.Resources.Exception_DuplicateEntryWithId, name))
        {
            Key = name;
        }

        /// <summary>
        /// Key is get-only, so the constructor fixes it for the exception's lifetime.
        /// </summary>
        public string Key { get; }
    }
}
