/*
 * Starts the WPF export tool in one of three ways, chosen by command-line switches. Every start
 * path first calls InitializeApplication, which sets up logging, then culture, then theming. A
 * /regserver or -regserver switch ends startup with no window. No arguments, or a MySettings
 * switch, opens the interactive MainWindow. Any other arguments go straight to the view model
 * behind an OutputWindow. The chosen window is kept in _outputWindow and shown at the end.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Common.Themes;
using braraVio.Shared.Windows;
using braraVio.SqlExport.Engine.ComponentModel;
using braraVio.SqlExport.Gui.Properties;
using braraVio.SqlExport.Gui.ViewModels;

namespace braraVio.SqlExport.Gui
{
    /// <summary>
    ///     Interaction logic for App.xaml
    /// </summary>
    public partial class App
    {
        /// <summary>
        /// Stays null when no log4net.config sits beside the assembly, which is why
        /// InitializeTheming calls it through the null-conditional operator.
        /// </summary>
        private static ILog _logger;
        private Window _outputWindow;

        /// <summary>
        /// The COM-created Application class also calls this. The order matters because theming
        /// logs through the logger that the first step may set.
        /// </summary>
        public static void InitializeApplication()
        {
            InitializeLogging();
            InitializeCulture();
            InitializeTheming();
        }

        private void Application_Startup(object sender, StartupEventArgs args)
        {
            InitializeApplication();

            // Process the unavoidable command line switches
            if (args.Args.Length > 0 && //
                (args.Args.Any(p => p.Equals(@"/regserver", StringComparison.OrdinalIgnoreCase)) || //
                 args.Args.Any(p => p.Equals(@"-regserver", StringComparison.OrdinalIgnoreCase))))
            {
                // On a registration run, the method returns before any window is created or shown.
                return;
            }

            // For example, no arguments or "foo -MySettings" both land here, while "foo" alone
            // goes to the else branch.
            if (args.Args.Length == 0 || //
                args.Args.Any(p => p.Equals(@"-mysettings", StringComparison.OrdinalIgnoreCase)) || //
                args.Args.Any(p => p.Equals(@"/mysettings", StringComparison.OrdinalIgnoreCase)))
            {
                // Show main window and wait for user input
                var viewModel = new MainViewModel {LimitUserMarks = 1000};

                // Process command line settings
                if (args.Args.Any(p => p.Equals(@"/MySettings", StringComparison.OrdinalIgnoreCase)) || //
                    args.Args.Any(p => p.Equals(@"-MySettings", StringComparison.OrdinalIgnoreCase)))
                {
                    viewModel.UseMySettings = true;
                    // The stored setting is cast to MetadataExportOptions, and that same value is
                    // passed to ParseMySettings.
                    viewModel.UseMySettingsValue = (MetadataExportOptions) Settings.Default.MySettings;
                    viewModel.ParseMySettings(viewModel.UseMySettingsValue);
                }

                // In interactive mode Setup gets a null array before the window exists. The else
                // branch creates the window first and then passes the real switches.
                viewModel.Setup((string[]) null);
                _outputWindow = new MainWindow {DataContext = viewModel};
            }
            else
            {
                // Started with command line arguments: show the output window only
                var viewModel = new MainViewModel();
                _outputWindow = new OutputWindow {DataContext = viewModel};
                viewModel.Setup(args.Args);
            }

            _outputWindow.Show();
        }

        private static void InitializeLogging()
        {
            var fileName = Assembly.GetExecutingAssembly().Location;
            // Looks for log4net.config in the executing assembly's folder. Without that file the
            // method returns early and _logger stays null.
            var configPath = Path.GetDirectoryName(fileName) + @"\log4net.config";

            if (File.Exists(configPath)) {
                log4net.Config.XmlConfigurator.Configure(new FileInfo(configPath));
            } else {
                return;
            }

            _logger = typeof(App).Logger();

            // Logs the application's file version together with the product version of the
            // assembly that defines LoggerExtensions.
            var fileVersion = FileVersionInfo.GetVersionInfo(fileName).FileVersion;
            var loggerVersion = FileVersionInfo.GetVersionInfo(typeof(LoggerExtensions).Assembly.Location).ProductVersion;

            _logger.Info($@"Application-Version: {fileVersion}; (Logger-Version: {loggerVersion})");
        }

        private static void InitializeCulture()
        {
            // The culture name falls back from Culture to FallbackCulture and then to de-DE, with
            // null and empty treated alike. CreateSpecificCulture turns a neutral name into a
            // specific culture for both formatting and UI resources.
            var cultureSetting = Settings.Default.Culture;

            if (string.IsNullOrEmpty(cultureSetting)) {
                cultureSetting = Settings.Default.FallbackCulture;

                if (string.IsNullOrEmpty(cultureSetting))
                    cultureSetting = @"de-DE";
            }

            Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.CreateSpecificCulture(cultureSetting);
            Thread.CurrentThread.CurrentUICulture = System.Globalization.CultureInfo.CreateSpecificCulture(cultureSetting);
        }

        private static void InitializeTheming()
        {
            _logger?.Debug(@"Initializing Theming...");

            try {
                // Dark stays the default for any WindowsTheme value other than Light or Dark.
                var theme = @"Dark";

                switch (ThemeDetector.GetWindowsTheme()) {
                    case ThemeDetector.WindowsTheme.Light:
                        theme = @"Light";
                        break;
                    case ThemeDetector.WindowsTheme.Dark:
                        theme = @"Dark";
                        break;
                }

                ThemesManager.Initialize(theme);
                _logger?.Debug($@"{theme} theme loaded successfully.");
            } catch (Exception e) {
                // A theming failure is only logged as a warning, and startup continues.
                _logger?.Warn(e, @"FAILED loading the initial Theme");
            }
        }
    }
}
