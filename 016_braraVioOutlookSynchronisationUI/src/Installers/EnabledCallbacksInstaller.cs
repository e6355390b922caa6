/*
 * Adds an extension method that registers seven button-enable command interfaces, each with its
 * implementation as a transient service. It returns the same collection so calls can be chained
 * with the other installers.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.EnabledCallbacks;
using braraVio.Outlook.Synchronisation.UIInfrastructure.Commands.EnabledCallbacks;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Installers
{
    public static class EnabledCallbacksInstaller
    {
        /// <summary>
        /// Transient means each resolution creates a new command, so consumers share no
        /// enable-command instance or its state.
        /// </summary>
        public static IServiceCollection EnabledCallbacksInstall(this IServiceCollection services) =>
            services.AddTransient<IDeleteAfterFilingButtonEnableCommand, DeleteAfterFilingButtonEnableCommand>()
                    .AddTransient<IDirectFillingButtonEnableCommand, DirectFillingButtonEnableCommand>()
                    .AddTransient<ISelectFirstMatchButtonEnableCommand, SelectFirstMatchButtonEnableCommand>()
                    .AddTransient<IShowHiddenRecordsButtonEnableCommand, ShowHiddenRecordsButtonEnableCommand>()
                    .AddTransient<IStoreMessageAsDocumentButtonEnableCommand, StoreMessageAsDocumentButtonEnableCommand>()
                    .AddTransient<IToggleDirectModeButtonEnableCommand, ToggleDirectModeButtonEnableCommand>()
                    .AddTransient<IOrgPositionButtonEnableCommand, OrgPositionButtonEnableCommand>();
    }

}
