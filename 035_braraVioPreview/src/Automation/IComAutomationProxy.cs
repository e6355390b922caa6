/*
 * Defines the COM-visible automation interface whose GUID equals ComAutomationServer.InterfaceId;
 * callers hand it an application object through Init or Run.
 */
using System;
using System.Runtime.InteropServices;
using braraVio.Interop.Data;
namespace braraVio.Preview.Automation
{
    [System.Runtime.InteropServices.Guid("CD6077D8-85CC-4574-8E61-62917C18DEA1")]
    [System.Runtime.InteropServices.ComVisible(true)]
    public interface IComAutomationProxy
    {
        void Run(Interop.Data.Application application);
        void Init(object application);
        void Dispose();
    }
}
