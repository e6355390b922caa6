/*
 * Dispatch-only COM contract: late-bound clients call SetOneNoteReference, then read
 * IsOneNoteReferenceSet to learn whether registration succeeded.
 */
using System.Runtime.InteropServices;



namespace braraVio.CRM.OneNote.AddIn.Wrapper
{
    //Schnittstelle für COM-Kommunikation
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [GuidAttribute("591ED333-3A92-4551-B98A-A3DEE822ACAD")]
    public interface IComInterface
    {
        void SetOneNoteReference(Interop.Data.Application orgData);
        bool IsOneNoteReferenceSet { get; }

    }
}
