/*
 * Declares a context, disposable both synchronously and asynchronously, that exposes a provider
 * name, an Autofac lifetime scope, cache clearing and XElement creation.
 */
using System;
using System.Xml.Linq;
using Autofac;

namespace braraVio.Data.Contracts
{
    public interface IContextBase: IContextReference, IDisposable, IAsyncDisposable
    {
        string Provider { get; }
        ILifetimeScope Scope { get; }

        void ClearCaches();
        XElement CreateContextElement();
    }
}
