/*
 * Contract for storing components by string key and resolving them.
 */
using System;

namespace braraVio.DependencyInversion.Kernel
{
    public interface IBraraVioKernel : IDisposable
    {
        IBraraVioKernel Register(object component, string key);

        object Resolve(string key);
    }
}
