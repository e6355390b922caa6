/*
 * Contract that exposes a settable Castle Windsor container for resolving registered components.
 */
using Castle.Windsor;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Services.Providers
{
    public interface IContainerProvider
    {
        IWindsorContainer Container { get; set; }
    }
}
