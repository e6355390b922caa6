/*
 * Carries the window's new topmost state to handlers of a topmost change.
 */
using System;

namespace braraVio.Preview
{
    public class TopMostChangedEventArgs : EventArgs
    {
        public bool IsTopMost { get; set; }
    }
}
