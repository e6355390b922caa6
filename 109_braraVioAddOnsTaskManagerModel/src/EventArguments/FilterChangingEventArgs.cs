/*
 * Event data whose Cancel flag, false by default, handlers can set.
 */
using System;

namespace braraVio.AddOns.TaskManager.Model.EventArguments
{
    public class FilterChangingEventArgs : EventArgs
    {
        public bool Cancel { get; set; }
    }
}
