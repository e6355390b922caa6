using System;
using Microsoft.Extensions.DependencyInjection;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories
{
    /// <summary>
    /// Creates registered services from the add-in's container.
    /// </summary>
    public interface IInstanceFactory
    {
        T Create<T>();
        Lazy<T> CreateLazy<T>();
        IServiceScope CreateScope();
    }
}
