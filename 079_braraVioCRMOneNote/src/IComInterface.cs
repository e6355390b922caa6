/*
 * Late-bound IDispatch COM interface, identified by its GUID, through which callers request a note
 * or an activity for an Application object.
 */
using braraVio.Interop.Data;
using System;
using System.Runtime.InteropServices;


namespace braraVio.CRM.OneNote
{
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch),
     Guid("AA21328C-0E64-4A67-B47A-FDD6ADFC592A")]
    public interface IComInterface
    {
        void AddNote(Application orgData);
        void AddActivity(Application orgData);
    }
}
