/*
 * Sets the theme to match the Windows theme, then resolves the launcher from the container and
 * runs it with the command-line arguments. The launcher's return value becomes the process exit
 * code. A theme failure is only logged, so the launcher still runs.
 */
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Logging;

using braraVio.Common.Themes;
using braraVio.Launcher.Contracts.Launcher.Startup;
using braraVio.Launcher.Managers;
using braraVio.Logging.Shared.Extensions;
using braraVio.Shared.Windows;

using System.Windows;

namespace braraVio.Launcher;

public partial class App : Application
{
    protected override void OnStartup(StartupEventArgs e) {
        base.OnStartup(e);

        // This runs before the launcher, so the theme is set up before any launcher window opens.
        // Its IoC.Provider call is the first one, which builds the container.
        InitializingThemes();

        string[] args = e.Args;
        int exitCode = IoC.Provider
                          .GetRequiredService<ILauncherApplication>()
                          .Run(args);

        // The launcher returns 0, 1 or -1 in its code paths, and this passes that value on as the
        // process exit code.
        Shutdown(exitCode);
    }

    private static void InitializingThemes() {
        ILogger<App> logger = IoC.Provider.GetRequiredService<ILogger<App>>();

        logger.LogInfo("Initializing themes");

        try {
            ThemeDetector.WindowsTheme systemTheme = ThemeDetector.GetWindowsTheme();

            // Any theme value other than Light or Dark becomes "System".
            string themeName = systemTheme switch
            {
                ThemeDetector.WindowsTheme.Light => "Light",
                ThemeDetector.WindowsTheme.Dark  => "Dark",
                _                                => "System"
            };

            ThemesManager.Initialize(themeName);
        }
        catch (Exception e) {
            // The error is swallowed, and startup goes on with whatever theme state exists.
            logger.LogException("Failed loading the initial theme", e);
        }
    }
}
