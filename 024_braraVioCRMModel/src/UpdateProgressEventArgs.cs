/*
 * Event arguments carrying a progress count in a public double field set by the constructor.
 */
using System;

namespace braraVio.CRM.Model
{
    public class UpdateProgressEventArgs : EventArgs
    {
        public double count;

        public UpdateProgressEventArgs(double count)
        {
            this.count = count;
        }
    }
}
