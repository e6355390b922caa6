/*
 * Plain record of a series' progress; Repeat's NextTask reads only LastDueDate from it.
 */
using System;

namespace braraVio.AddOns.TaskManager.Model
{
    public class RepeatInfo
    {
        public DateTime LastCreated { get; set; }
        public DateTime LastDueDate { get; set; }
        public int RepetitionsCount { get; set; }
        public bool IsDisabled { get; set; }
    }
}
