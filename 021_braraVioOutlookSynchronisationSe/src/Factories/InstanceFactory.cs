using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using System;

namespace braraVio.Outlook.Synchronisation.Services.Factories
{
    /// <summary>
    /// Factory-Klasse zur Erstellung von Instanzen von Modellen und Services in einem Dependency Injection (DI) Container.
    /// </summary>
    internal sealed class InstanceFactory : IInstanceFactory
    {
        private readonly IServiceProvider _provider;

        /// <summary>
        /// Konstruktor der Klasse <see cref="InstanceFactory"/>.
        /// </summary>
        /// <param name="provider">Der <see cref="IServiceProvider"/>, von dem Instanzen erstellt werden.</param>
        /// <exception cref="ArgumentNullException">Wenn <paramref name="provider"/> null ist.</exception>
        public InstanceFactory(IServiceProvider provider) => _provider = provider ?? throw new ArgumentNullException(nameof(provider));

        #region IInstanceFactory Members

        /// <inheritdoc/>
        public T Create<T>() => (T)_provider.GetRequiredService(typeof(T));

        /// <inheritdoc/>
        public Lazy<T> CreateLazy<T>() => new Lazy<T>(() => (T)_provider.GetRequiredService(typeof(T)));

        /// <inheritdoc/>
        public IServiceScope CreateScope() => _provider.CreateScope();

        #endregion
    }
}
