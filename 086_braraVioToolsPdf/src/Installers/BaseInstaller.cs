/*
 * Runs last among the installers and wires configuration, licensing and logging context from the
 * services registered before it. It builds a temporary provider from the current collection and
 * registers log file options and metadata read from the JSON configuration. It also registers the
 * license right away and replaces the log context with one stamped with the app name and assembly
 * version.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Logging.Contracts.Models.Config;
using braraVio.Logging.Contracts.Models.DTO;
using braraVio.Tools.Pdf.Contracts.Models.Config;
using braraVio.Tools.Pdf.Contracts.Services.Prerequisite;
using braraVio.Tools.Pdf.Contracts.Services.Providers;

namespace braraVio.Tools.Pdf.Installers
{
    public static class BaseInstaller
    {
        private static readonly string Version;

        /// <summary>
        /// Throws when the assembly has no version. Because the static constructor then fails, any
        /// first use of BaseInstaller throws TypeInitializationException.
        /// </summary>
        static BaseInstaller()
        {
            var version = typeof(BaseInstaller).Assembly.GetName().Version?.ToString()
                ?? throw new InvalidOperationException("Assembly version is not defined. Ensure it is set in the project file.");

            Version = version;
        }

        public static IServiceCollection BaseInstall(this IServiceCollection services)
        {
            // This provider is separate from the one built after BaseInstall, and the factories
            // below resolve their sources from it. BaseInstall must therefore run after every
            // installer whose services they need.
            var provider = services.BuildServiceProvider();

            LoadConfigs(services, provider);
            RegisterLicense(provider);
            AddLogContext(services, provider);

            return services;
        }

        private static void LoadConfigs(IServiceCollection services, ServiceProvider provider)
        {
            services.AddSingleton<ILogFileOptions>(sp => provider.GetRequiredService<IJsonConfigurations>()
                .GetAppConfig().Logging.File);

            services.AddSingleton<IMetadataSection>(sp => provider.GetRequiredService<IJsonConfigurations>()
                .GetAppConfig().Metadata);
        }

        private static void RegisterLicense(IServiceProvider provider)
        {
            var _initializer = provider.GetRequiredService<ISyncfusionInitializer>();
            // Runs immediately during installation, not when a service is first resolved.
            _initializer.EnsureLicenseRegistered();
        }

        private static void AddLogContext(IServiceCollection services, ServiceProvider provider)
        {
            // This registration comes after the earlier ILogContext, so resolving a single
            // ILogContext from the final container returns this factory's result. That result is
            // the earlier instance, taken from the temporary provider, with its name and version
            // set.
            services.AddSingleton<ILogContext>(sp =>
            {
                var context = provider.GetRequiredService<ILogContext>();
                context.AppName = "PDF-Tools";
                context.AppVersion = Version;

                return context;
            });
        }
    }
}
