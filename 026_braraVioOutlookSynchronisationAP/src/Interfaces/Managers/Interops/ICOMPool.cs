/*
 * Disposable contract for a COM object pool: it can mark objects as protected, check whether an
 * object is protected, remove protection while releasing an object, or pass one through Infuse.
 */
using System;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Interops
{
    public interface ICOMPool : IDisposable
    {
        void Protect<T>(T obj);
        bool IsProtected(object obj);
        void RecindProtectionAndRelease<T>(T obj);
        T Infuse<T>(T obj);
    }
}
