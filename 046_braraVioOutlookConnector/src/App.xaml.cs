/*
 * Starts the WPF application: the constructor loads the markup, and startup reads the running
 * assembly's product version before base startup, showing any exception in a message box.
 */
using System;
using System.Diagnostics;
using System.Reflection;
using System.Windows;

namespace braraVio.Outlook.Connector
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : Application
    {
        #region Konstruktor

        public App()
        {
            InitializeComponent();
        }

        #endregion

        #region Applikationslogik

        protected override void OnStartup(StartupEventArgs e)
        {
            // LogVersions runs first, so if it throws, base.OnStartup is skipped and the Startup
            // event is not raised.
            try
            {
                LogVersions();
                base.OnStartup(e);
            }
            catch (Exception exception)
            {
                MessageBox.Show(exception.ToString());
            }
        }

        void LogVersions()
        {
            // Read from the file version resource at the executing assembly's location.
            var assemblyVersion = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).ProductVersion;
        }

        #endregion
    }
}
