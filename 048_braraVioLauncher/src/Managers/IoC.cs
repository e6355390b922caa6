/*
 * Holds one process-wide service provider, built the first time Provider is read. Every installer
 * is chained into one service collection, and the application config is loaded once right after
 * the build. Reset disposes the provider and clears the field, so the next read of Provider builds
 * a fresh one. Creation and reset share one lock.
 */
using braraVio.Common.Themes;
using braraVio.Launcher.Installers;
using braraVio.Launcher.Models.Installers;
using braraVio.Launcher.Services.Installers;
using braraVio.Launcher.UIInfrastructure.Installers;
using braraVio.Logging.Contracts.Models.Config;
using braraVio.Logging.Contracts.Services.Providers;
using braraVio.Logging.Installers;
using braraVio.Logging.Models.Installers;
using braraVio.Logging.Services.Installers;

using System;
using System.Diagnostics;
using System.Reflection;

using Microsoft.Extensions.DependencyInjection;

namespace braraVio.Launcher.Managers;

/// <summary>A simple and custom implementation of IoC.</summary>
internal static class IoC
{
    /// <summary>
    /// Monitor locks are reentrant, so the nested lock on this same object in GetProvider is taken
    /// at once by the thread that already holds it.
    /// </summary>
    private static readonly object Lock = new();
    /// <summary>
    /// This is null until the first read of Provider, and again after Reset.
    /// </summary>
    private static IServiceProvider? _provider;


    /// <summary>Gets the service provider.</summary>
    public static IServiceProvider Provider => GetProvider();

    /// <summary>Resets the <see cref="IoC"/> service provider.</summary>
    internal static void Reset() {
        lock (Lock) {
            // A null field fails this pattern, so calling Reset before the first build leaves
            // everything as it is.
            if (_provider is not IDisposable disposable)
                return;

            disposable.Dispose();
            _provider = null;
        }
    }

    /// <summary>Get the lazy <see cref="IServiceProvider"/> service provider instance.</summary>
    private static IServiceProvider GetProvider() {
        // First gate
        lock (Lock) {
            if (_provider is not null)
                return _provider;

            // Second gate - IMPORTANT
            lock (Lock) {
                // lock fields for later use IoC
                string currentVersionSetup = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileVersion
                                             ?? throw new InvalidOperationException("Assembly version is not defined. Ensure it is set in the project file.");

                // The executing assembly's file version is passed into DTosInstall. If that
                // version is missing, the code throws before this assignment, so the field stays
                // null and the next read retries the build.
                _provider ??= new ServiceCollection()
                              .FactoriesInstall()
                              .DTosInstall("orgLauncher", currentVersionSetup)
                              .LauncherDTosInstall()
                              .AppEventsInstall()
                              .SystemIOsInstall()
                              .ConfigsInstall()
                              .LauncherConfigsInstall()
                              .ValidationsInstall()
                              .RepairsInstall()
                              .UIsInstall()
                              .ProvidersInstall<IAppConfig>(AppDomain.CurrentDomain.BaseDirectory)
                              .FileCoresInstall()
                              .LoggingProvidersInstall()
                              .ViewsInstall()
                              .BuildersInstall()
                              .CommandsInstall()
                              .ViewModelsInstall()
                              .StartupsInstall()
                              .BuildServiceProvider();

                // The config is loaded eagerly so it is ready before any caller gets the provider.
                // If this throws, the field is already assigned, so later reads return the
                // provider without loading the config again.
                IJsonConfigurations<IAppConfig> jsonConfigurations = _provider.GetRequiredService<IJsonConfigurations<IAppConfig>>();

                // load startup of application config
                _ = jsonConfigurations.GetAppConfig();
            }

            return _provider;
        }
    }
}
