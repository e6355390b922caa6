using Castle.Windsor;

using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.DataAccess.Providers;
using Castle.MicroKernel.Registration;
using Castle.MicroKernel.SubSystems.Configuration;

namespace braraVio.Outlook.Synchronisation.DataAccess.Installers {

  /// <summary>
  /// Responsible for bootstrapping database and sessions providers.
  /// </summary>
  public class ProvidersInstaller : IWindsorInstaller {

    /// <summary>
    /// Installs the providers components.
    /// </summary>
    /// <param name="container">
    /// IoC container instance.
    /// </param>
    /// <param name="store">
    /// Configuration pool.
    /// </param>
    public void Install(IWindsorContainer container, IConfigurationStore store) {
      // The database provider is transient, so every component resolving it gets its own instance.
      // The session provider is a singleton shared for the container's lifetime, so its state must
      // tolerate concurrent use.
      container.Register(Component.For<IDatabaseProvider>().ImplementedBy<DatabaseProvider>().LifeStyle.Transient);
      // Registering ISessionProvider a second time in the same container throws a component
      // registration exception, so this installer must run only once.
      container.Register(Component.For<ISessionProvider>().ImplementedBy<SessionProvider>().LifeStyle.Singleton);
    }
  }
}
