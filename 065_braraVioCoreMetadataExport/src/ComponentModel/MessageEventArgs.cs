/*
 * Event data carrying one optional text message, set through the constructor or later through its
 * property.
 */
using System;
using TB.ComponentModel;

namespace braraVio.Core.MetadataExport.ComponentModel
{
    public class MessageEventArgs: EventArgs
    {
        public string Message { get; set; }

        public MessageEventArgs()
        {
        }

        public MessageEventArgs(string message)
        {
            Message = message;
        }
    }
}
