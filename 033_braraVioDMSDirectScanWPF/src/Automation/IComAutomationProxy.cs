/*
 * Defines the single COM-visible entry point, bound to Application.InterfaceId, that the class
 * factory returns to callers who request a scan.
 */
using System;
using System.Runtime.InteropServices;
using braraVio.Interop;
using braraVio.Interop.DbServer;
using braraVio.Interop.Data;

namespace braraVio.DMS_DirectScanWPF.Automation
{
    [ComVisible(true)]
    [Guid(Application.InterfaceId)]
    public interface IComAutomationProxy
    {
        void ScanDocumentAndSaveToDatabase(string fullPathToTemplate, Interop.DbServer.Field documentField, Interop.Data.Application orgApplication);
    }
}
