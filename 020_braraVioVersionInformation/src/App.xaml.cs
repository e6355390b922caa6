/*
 * Sets up the WPF application when it starts. Startup first configures log4net and logs the
 * application and logger versions, then applies the current culture, then picks and loads the UI
 * theme. The logger must be configured first, because both initialization helpers write to the
 * shared static logger.
 */
using System;
using System.Diagnostics;
using System.Globalization;
using System.Reflection;
using System.Threading;
using System.Windows;
using System.Windows.Markup;

using log4net.Appender;
using log4net.Repository.Hierarchy;

using braraVio.Common.Diagnostics;
using braraVio.Common.Themes;

using ThemeDetector = braraVio.Common.Themes.ThemeDetector;

namespace braraVio.Version.Information;

public partial class App
{

    private static log4net.ILog _logger = null;

    private void Application_Startup(object sender, StartupEventArgs args)
    {
        Assembly currentAssembly = Assembly.GetEntryAssembly();
        // Configure Logging:
        log4net.Config.XmlConfigurator.Configure(log4net.LogManager.GetRepository(currentAssembly), new System.IO.FileInfo("log4net.config"));
        _logger = typeof(App).Logger();

        string loggerVersion = FileVersionInfo.GetVersionInfo(typeof(LoggerExtensions).Assembly.Location).ProductVersion;
        string version = FileVersionInfo.GetVersionInfo(currentAssembly.Location).ProductVersion;
        AssemblyFileVersionAttribute assemblyFileVersionAttribute = currentAssembly.GetCustomAttribute(typeof(AssemblyFileVersionAttribute)) as AssemblyFileVersionAttribute;
        // If the assembly has a file-version attribute, that value replaces the product version in
        // the log line.
        if (assemblyFileVersionAttribute != null) version = assemblyFileVersionAttribute.Version;
        _logger.Info($"Application-Version: {version} (Logger-Version: {loggerVersion})");

        InitializeCulture();
        InitializeTheming();
    }

    /// <summary>
    /// Initializes the culture.
    /// </summary>
    private static void InitializeCulture()
    {
        CultureInfo currentCulture = CultureInfo.CurrentCulture;
        _logger.Info($"Culture is initialized to '{currentCulture.Name}'");

        // Set culture as default for all threads:
        Thread.CurrentThread.CurrentCulture = currentCulture;
        Thread.CurrentThread.CurrentUICulture = currentCulture;
        // WPF elements format bindings with their Language property, not the thread culture.
        // Overriding the default here makes dates and numbers in bindings follow the current
        // culture. OverrideMetadata may run only once per type, so this method must not be called
        // twice.
        FrameworkElement.LanguageProperty.OverrideMetadata(
            typeof(FrameworkElement), new FrameworkPropertyMetadata(
                XmlLanguage.GetLanguage(currentCulture.IetfLanguageTag)));
    }

    /// <summary>
    /// Initializes the theming.
    /// </summary>
    private static void InitializeTheming()
    {
        _logger.Debug("Initializing theming");

        try
        {
            // Because the value is fixed to "System", the Windows theme detector decides the
            // theme. Any detector result other than Light or Dark leaves "System" to be passed on.
            string theme = "System";
            if (string.IsNullOrEmpty(theme) || theme.Equals("System", StringComparison.OrdinalIgnoreCase))
            {
                switch (ThemeDetector.GetWindowsTheme())
                {
                    case ThemeDetector.WindowsTheme.Light:
                        theme = "Light";
                        break;
                    case ThemeDetector.WindowsTheme.Dark:
                        theme = "Dark";
                        break;
                }
            }

            ThemesManager.Initialize(theme);
        }
        catch (Exception ex)
        {
            // A theme failure is only logged, and the application keeps running with whatever
            // theme is active.
            _logger.Warn("FAILED loading the initial Theme", ex);
        }
    }
}
