/*
 * Carries one template activity row as DbRepository.ReadActivities reads it, one property per
 * requested field. WriteWorkflowActivities copies the properties into a new row, treating Date and
 * DateUntil as offsets from a fixed reference timestamp and a null DateUntil as unset.
 */
using System;

namespace braraVio.CRM.OSWFG
{
    public class Activity
    {
        public Activity(string subject) { Subject = subject; }

        public string Subject { get; set; }
        public DateTime? Date { get; set; }
        public DateTime? DateUntil { get; set; }
        public string Type { get; set; }
        public bool Entry { get; set; }
        public string Priority { get; set; }
        public DateTime Duration { get; set; }
        public string Reference { get; set; }
        public DateTime? ReferenceDate { get; set; }
        public string Responsible { get; set; }
        public bool Completed { get; set; }
        public string Sender { get; set; }
        public string SenderTechnical { get; set; }
        public string Recipient { get; set; }
        public string RecipientTechnical { get; set; }
        public string Memo { get; set; }
        public DateTime PreAlarm { get; set; }
        public object Document { get; set; }
    }
}
