/*
 * Contract for a container that runs installers, stores components under string keys and returns
 * them by key.
 */
using System;
using braraVio.DependencyInversion.Registration;

namespace braraVio.DependencyInversion.Container
{
    public interface IBraraVioContainer : IDisposable
    {
        IBraraVioContainer Install(params IBraraVioInstaller[] installers);
        
        IBraraVioContainer Register(object component, string key);

        object Resolve(string key);
    }
}
