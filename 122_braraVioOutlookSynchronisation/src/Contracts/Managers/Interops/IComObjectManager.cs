/*
 * Contract for marking COM objects as protected, releasing them, and disposing of the manager.
 */
using System;

namespace braraVio.Outlook.Synchronisation.Contracts.Managers.Interops
{
    public interface IComObjectManager : IDisposable
    {
        void Protect<T>(T obj);
        bool IsProtected(object obj);

        void RecindProtectionAndRelease<T>(T obj);

        T Infuse<T>(T obj);
    }
}
