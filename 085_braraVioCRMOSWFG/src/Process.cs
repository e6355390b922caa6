/*
 * Holds the subject, end date, responsible, description, memo and status that
 * DbRepository.GetProcess reads from a template process row. CreateWorkflow uses only its Subject.
 */
using System;

namespace braraVio.CRM.OSWFG
{
    public class Process
    {
        public Process(string subject) { Subject = subject; }

        public string Subject { get; set; }
        public DateTime? EndDate { get; set; }
        public string Responsible { get; set; }
        public string Description { get; set; }
        public string Memo { get; set; }
        public string Status { get; set; }
    }
}
