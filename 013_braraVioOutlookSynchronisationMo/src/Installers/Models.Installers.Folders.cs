using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Folders;
using braraVio.Outlook.Synchronisation.Models.DTO.Outlook;

namespace braraVio.Outlook.Synchronisation.Models.Installers
{
    /// <summary>
    ///     Provides a DI container installation for Folders namespace
    /// </summary>
    public static class FoldersInstaller
    {
        /// <summary>
        ///     Installs all the IFolders* interfaces implementations
        /// </summary>
        /// <param name="services"></param>
        /// <returns></returns>
        public static IServiceCollection FoldersInstall(this IServiceCollection services) =>
            services.AddSingleton<IOlFolderData, OlFolderData>();
    }
}
