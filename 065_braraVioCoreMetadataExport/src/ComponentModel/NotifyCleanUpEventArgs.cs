/*
 * Event data for a clean-up notification: both constructors set the name, and the message stays
 * null when the one-argument constructor is used.
 */
using System;

namespace braraVio.Core.MetadataExport.ComponentModel
{
    public class NotifyCleanUpEventArgs : EventArgs
    {
        public string Name { get; set; }
        public string Message { get; set; }

        public NotifyCleanUpEventArgs(string name)
        {
            Name = name;
        }

        public NotifyCleanUpEventArgs(string name, string message)
        {
            Message = message;
            Name = name;
        }
    }
}
