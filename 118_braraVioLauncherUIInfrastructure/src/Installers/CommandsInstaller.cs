/*
 * Registers the five help-dialog commands with the container as transient services, mapping each
 * contract interface to its internal implementation.
 */
using Microsoft.Extensions.DependencyInjection;

namespace braraVio.Launcher.UIInfrastructure.Installers
{
    public static class CommandsInstaller
    {
        /// <summary>
        /// Transient means each resolve builds a new command, so every view model gets its own
        /// instances and its own RequestClose subscribers.
        /// </summary>
        public static IServiceCollection CommandsInstall(this IServiceCollection services) => services
            .AddTransient<Contracts.UIInfrastructure.Commands.IDiagnoseCommand, Commands.DiagnoseCommand>()
            .AddTransient<Contracts.UIInfrastructure.Commands.IOpenLogCommand, Commands.OpenLogCommand>()
            .AddTransient<Contracts.UIInfrastructure.Commands.IOpenLogFolderCommand, Commands.OpenLogFolderCommand>()
            .AddTransient<Contracts.UIInfrastructure.Commands.ICopyLogPathCommand, Commands.CopyLogPathCommand>()
            .AddTransient<Contracts.UIInfrastructure.Commands.ICloseCommand, Commands.CloseCommand>();
    }
}
