/*
 * Creates instances by type and an optional string key, and must be disposed.
 */
using System;

namespace braraVio.Outlook.Synchronisation.Contracts.Factories
{
    public interface ISyncingFactory : IDisposable
    {
        
        T Instantiate<T>(string key = null);
    }
}
