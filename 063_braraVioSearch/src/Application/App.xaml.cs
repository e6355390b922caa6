/*
 * Starts the WPF application: it configures log4net, opens a console when the first argument is
 * "console", runs the base startup, registers a COM automation server and then applies a Light or
 * Dark theme based on the Windows setting. On exit it frees the console only if one was opened.
 */
using System;
using System.Runtime.InteropServices;
using System.Linq;
using braraVio.Search.Automation;
using braraVio.Common.Diagnostics;
using braraVio.Common.Themes;
using braraVio.Shared.Windows;
using log4net;
using log4net.Config;

namespace braraVio.Search.Application
{
    public partial class App
    {
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(App));

        private bool _hasConsole;
        ComAutomationServer _server;

        [DllImport("kernel32.dll")]
        public static extern bool AllocConsole();

        [DllImport("kernel32.dll")]
        public static extern bool FreeConsole();

        protected override void OnStartup(System.Windows.StartupEventArgs e)
        {
            // Loads the log4net settings from the application config before the first log call, so
            // the debug messages below reach the configured appenders.
            XmlConfigurator.Configure();
            _logger.Debug("start");

            string[] commandLineArgs = Environment.GetCommandLineArgs();
            // Index 0 holds the program path, so "App.exe console" gives two entries and
            // ElementAt(1) is "console".
            if (commandLineArgs.Length > 1 && commandLineArgs.ElementAt(1) == "console")
            {
                _logger.Debug("alloc console");
                // Keeps AllocConsole's result, so OnExit frees the console only when one was
                // actually created.
                _hasConsole = AllocConsole();
            }

            base.OnStartup(e);

            _server = new ComAutomationServer();
            _server.Register();
            _logger.Debug("com server registered");

            InitializeTheming();
        }

        protected override void OnExit(System.Windows.ExitEventArgs e)
        {
            if (_hasConsole)
            {
                _logger.Debug("free console");
                FreeConsole();
            }

            base.OnExit(e);
        }

        #region Theming
        private static void InitializeTheming()
        {
            try
            {
                _logger.Debug("Initializing theming...");

                // Dark is the fallback: any detected value other than Light keeps it.
                string windowsAppTheme = "Dark";
                var windowsTheme = ThemeDetector.GetWindowsTheme();
                switch (windowsTheme)
                {
                    case ThemeDetector.WindowsTheme.Light:
                        windowsAppTheme = "Light";
                        break;
                    case ThemeDetector.WindowsTheme.Dark:
                        windowsAppTheme = "Dark";
                        break;
                    default:
                        break;
                }

                ThemesManager.Initialize(windowsAppTheme);

                _logger.Debug("Theming initialized.");
            }
            catch (Exception exception)
            {
                // A failure in detection or in ThemesManager is only logged, so startup continues
                // without a theme.
                _logger.Warn(exception, "FAILED loading the initial Theme");
            }
        }
        #endregion
    }
}
