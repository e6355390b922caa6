/*
 * Holds a process with an id and subject that are fixed after construction, and a selection flag
 * that starts true. The three-argument constructor chains to the two-argument one and adds Oid,
 * which otherwise stays null.
 */
namespace braraVio.CRM.Model
{
    public class Process
    {
        public string Oid { get; private set; }
        public string Id { get; private set; }
        public string Subject { get; private set; }
        public bool IsSelected { get; set; }

        public Process(string id, string subject)
        {
            this.Id = id;
            this.Subject = subject;
            this.IsSelected = true;
        }

        public Process(string id, string subject, string oid)
            : this(id, subject)
        {
            this.Oid = oid;
        }
    }
}
