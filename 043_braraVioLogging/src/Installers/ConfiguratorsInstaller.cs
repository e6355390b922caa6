/*
 * Registers a single LogConfigurator instance in the container under the key "ILogConfigurator".
 */
using braraVio.DependencyInversion.Container;
using braraVio.DependencyInversion.Registration;
using braraVio.Logging.Configurators;

namespace braraVio.Logging.Installers;

public class ConfiguratorsInstaller : IBraraVioInstaller
{
    /// <summary>
    /// Explicit implementation, so Install can only be called through IBraraVioInstaller.
    /// </summary>
    void IBraraVioInstaller.Install(IBraraVioContainer container)
    {
        ILogConfigurator logConfig = new LogConfigurator();

        container.Register(logConfig, "ILogConfigurator");
    }   
}
