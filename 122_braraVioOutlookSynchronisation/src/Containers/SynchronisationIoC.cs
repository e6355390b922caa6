/*
 * Keeps one static Windsor container that SetContainer builds on its first call by running every
 * installer in turn. The action passed on that first call reaches the notify-icon presenter, and
 * later actions are ignored until ResetContainer clears the field.
 */
namespace braraVio.Outlook.Synchronisation.Containers
{
    using Installers;
    using Castle.Windsor;
    using System;

    internal static class SynchronisationIoC
    {
        private static readonly object Lock = new object();
        private static IWindsorContainer _container;
        internal static IWindsorContainer Container => _container;

        /// <summary>
        /// Double-checked locking: the outer null test skips the lock once the container exists,
        /// and the inner test stops a thread that waited on the lock from building a second
        /// container.
        /// </summary>
        internal static void SetContainer(Action<object> action)
        {
            if (_container == null)
            {
                lock (Lock)
                {
                    if (_container == null) _container = new WindsorContainer()
                        .Install(new InteropsInstaller())
                        .Install(new TransformersInstaller())
                        .Install(new ViewModelsInstaller(action))
                        .Install(new CrudsInstaller())
                        .Install(new FoldersInstaller())
                        .Install(new BraraVioRepositoriesInstaller())
                        .Install(new OutlookRepositoriesInstaller())
                        .Install(new SelectionsInstaller())
                        .Install(new ModulesInstaller())
                        .Install(new BaseInstaller());
                }  
            }  
        }

        /// <summary>
        /// Only drops the reference, so the next SetContainer call builds a new container, while
        /// holders of the old one keep using it.
        /// </summary>
        internal static void ResetContainer()
        {
            _container = null;
        }
    }
}
