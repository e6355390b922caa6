/*
 * Registers the notify-icon presenter, built with the action that was passed in when the container
 * was created.
 */
namespace braraVio.Outlook.Synchronisation.Installers
{
    using Castle.MicroKernel.Registration;
    using Castle.MicroKernel.SubSystems.Configuration;
    using Castle.Windsor;
    using Contracts.UIInfrastructure.ViewModels.NotificationArea;
    using UIInfrastructure.ViewModels.NotificationArea;
    using System;

    internal class ViewModelsInstaller : IWindsorInstaller
    {
        private readonly Action<object> _action;

        public ViewModelsInstaller(Action<object> action)
        {
            _action = action;
        }

        public void Install(IWindsorContainer container, IConfigurationStore store)
        {
            // The factory method closes over _action and, because the lifestyle is singleton, runs
            // only on the first resolution; later resolutions from the same container return that
            // presenter.
            container.Register(Component.For<INotifyIconPresenter>().UsingFactoryMethod(_ => new NotifyIconPresenter(_action)).LifeStyle.Singleton);
        }
    }
}
