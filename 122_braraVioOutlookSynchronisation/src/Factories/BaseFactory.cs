/*
 * Base for factories that make sure the shared container exists and then resolve services from it.
 */
namespace braraVio.Outlook.Synchronisation.Factories
{
    using Containers;
    using Castle.Windsor;
    using System;

    public abstract class BaseFactory
    {
        /// <summary>
        /// Captured once in the constructor, so after ResetContainer this factory still resolves
        /// from the earlier container.
        /// </summary>
        private readonly IWindsorContainer _container;

        protected BaseFactory(Action<object> action)
        {
            SynchronisationIoC.SetContainer(action);
            _container = SynchronisationIoC.Container;
        }

        protected void ResetContainer()
        {
            SynchronisationIoC.ResetContainer();
        }

        /// <summary>
        /// A null or empty key resolves the default component for T, and any other key resolves the
        /// component registered under that name.
        /// </summary>
        protected T GetService<T>(string key = null)
        {
            return string.IsNullOrEmpty(key) ? _container.Resolve<T>() : _container.Resolve<T>(key);
        }
    }
}
