/*
 * Holds one lazily built, process-wide service provider that combines the factory, builder,
 * database-provider, controller and base registrations. GetProvider builds it on first access with
 * double-checked locking, and Reset disposes it and clears the field so that the next access
 * builds a fresh one.
 */
using System;
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Automation;
using braraVio.Outlook.Installers;
using braraVio.Outlook.Synchronisation.DataAccess.Installers;
using braraVio.Outlook.Synchronisation.Managers.Installers;
using braraVio.Outlook.Synchronisation.Services.Installers;

namespace braraVio.Outlook.Managers
{
    internal class IoC
    {
        private static readonly object Lock = new object();
        private static IServiceProvider _provider;

        internal static IServiceProvider Provider => IoC.GetProvider();

        internal static IServiceProvider GetProvider()
        {
            // The fast path skips the lock once the provider exists; the second null check inside
            // the lock stops two threads that both saw null from building two providers.
            if (IoC._provider != null)
                return IoC._provider;
            lock (IoC.Lock)
            {
                if (IoC._provider == null)
                    IoC._provider = new ServiceCollection().FactoriesInstall().BuildersInstall().DbProvidersInstall().ControllersInstall().BaseInstall().BuildServiceProvider();
            }
            return IoC._provider;
        }

        internal static void Reset()
        {
            lock (IoC.Lock)
            {
                // The provider is disposed only when it implements IDisposable; clearing happens
                // under the same lock that guards building.
                if (IoC._provider is IDisposable provider)
                    provider.Dispose();
                IoC._provider = null;
            }
        }
    }
}
