using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.Common.Exceptions;
using braraVio.Outlook.Synchronisation.Common.Exceptions;

namespace braraVio.Outlook.Synchronisation.Common.Installers
{
    /// <summary>
    /// Extension methods for registering dependency injection services related to exceptions.
    /// </summary>
    public static class ExceptionsInstaller
    {
        /// <summary>
        /// Registers dependency injection services related to exceptions.
        /// </summary>
        /// <param name="services">The service collection to register the services with.</param>
        /// <returns>The updated service collection.</returns>
        public static IServiceCollection ExceptionsInstall(this IServiceCollection services)
        {
            // Transient registration means each resolve creates a new exception or warning
            // instance.
            return services.AddTransient<IWarning, Warning>()
                .AddTransient<IInvalidQueryException, InvalidQueryException>()
                .AddTransient<IOrgException, OrgException>();
        }
    }
}
