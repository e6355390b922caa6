using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using braraVio.Outlook.Synchronisation.Models.DTO.BraraVio;
using Serialization = braraVio.Outlook.Synchronisation.Models.DTO.Serialization;

namespace braraVio.Outlook.Synchronisation.Models.Installers
{
    /// <summary>
    ///     Provides a DI container installation for braraVio namespace
    /// </summary>
    public static class BraraViosInstaller
    {
        /// <summary>
        ///     Installs all the IBraraVio* interfaces implementations
        /// </summary>
        /// <param name="services"></param>
        /// <returns></returns>
        public static IServiceCollection BraraViosInstall(this IServiceCollection services) =>
            services
                .AddTransient<IOrgRead, OrgRead>()
                .AddTransient<IRecordInfo<Serialization.GroupInfo>, RecordInfo>()
                .AddTransient<ITableInfo<Serialization.SearchConfiguration, Serialization.ImportConfiguration>,
                    TableInfo
                >()
                .AddTransient<IBlueprint<Serialization.SearchConfiguration, Serialization.ImportConfiguration>, Blueprint
                >()
                .AddTransient<ITableSnapshot, TableSnapshot>();
    }
}
