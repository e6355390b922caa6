/*
 * Holds a contact name and email address taken from a database.
 */
using System.Diagnostics;

namespace braraVio.ePost.Contracts
{
    [DebuggerDisplay("Name = {Name}, EmailAddress = {Email})")]
    public sealed class DatabaseContact
    {
        public string Name { get; set; }
        public string EmailAddress { get; set; }

        /// <summary>
        /// Depends only on EmailAddress; a contact with no name but a non-blank email counts as
        /// valid.
        /// </summary>
        public bool IsValid => !string.IsNullOrWhiteSpace(EmailAddress);

        public override string ToString()
        {
            return Name;
        }
    }
}
