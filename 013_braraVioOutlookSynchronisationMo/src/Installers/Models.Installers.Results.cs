using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Results;
using braraVio.Outlook.Synchronisation.Models.DTO.Results;

namespace braraVio.Outlook.Synchronisation.Models.Installers
{
    /// <summary>
    ///     Provides a DI container installation for Results namespace
    /// </summary>
    public static class ResultsInstaller
    {
        /// <summary>
        ///     Installs all the IResult* interfaces implementations
        /// </summary>
        /// <param name="services"></param>
        /// <returns></returns>
        public static IServiceCollection ResultsInstall(this IServiceCollection services) =>
            services.AddTransient<IWriteProcedureResult, WriteProcedureResult>()
                .AddTransient<IArchivingStateChangedArgs, ArchivingStateChangedArgs>();
    }
}
