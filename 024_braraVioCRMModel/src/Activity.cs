/*
 * Holds one activity record: subject, date, direction flag, type, sender, recipient, memo and
 * process id. The values are set only through the constructors and can't be changed afterwards.
 * The second constructor chains to the first and then adds Oid, so an activity built with the
 * first constructor keeps a null Oid.
 */
namespace braraVio.CRM.Model
{
    using System;

    public class Activity
    {
        public string Oid { get; private set; }
        public string Subject { get; private set; }
        public DateTime Date { get; private set; }
        public bool Incoming { get; private set; }
        public string Typ { get; private set; }
        public string Sender { get; private set; }
        public string Recipient { get; private set; }
        public string Memo { get; private set; }
        public string ProcessId { get; private set; }

        public Activity(string subject, DateTime date, bool incoming, string typ, string sender, string recipient, string memo, string processId)
        {
            this.Date = date;
            this.Incoming = incoming;
            this.Typ = typ;
            this.Subject = subject;
            this.Sender = sender;
            this.Recipient = recipient;
            this.Memo = memo;
            this.ProcessId = processId;
        }

        /// <summary>
        /// Runs the eight-argument constructor first, so Oid is the only value this body sets
        /// itself.
        /// </summary>
        public Activity(string subject, DateTime date, bool incoming, string typ, string sender, string recipient, string memo, string processId, string oid)
            : this(subject, date, incoming, typ, sender, recipient, memo, processId)
        {
            this.Oid = oid;
        }
    }
}
