/*
 * Carries a mail together with table, field and record identifier strings as event data, all set
 * after construction.
 */
using System;

namespace braraVio.Components.HTMLEMails.GUI
{
    public class InspectorEventArgs : EventArgs
    {
        public InspectorEventArgs()
        { }

        public Mail EMail
        {
            get; set;
        }

        public string Table
        {
            get; set;
        }

        public string Field
        {
            get; set;
        }
        public string RecOid
        {
            get;set;
        }
    }
}
