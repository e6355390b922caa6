/*
 * Help window that shows the executing assembly's file version. It is hidden rather than closed,
 * so one instance can be shown again.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Reflection;
using System.Windows;

namespace braraVio.Search.Application
{
    /// <summary>
    /// Interaction logic for HelpWindow.xaml
    /// </summary>
    public partial class HelpWindow : Window
    {
        public string Version { get; set; }
        public HelpWindow()
        {
            InitializeComponent();
            var assembly = Assembly.GetExecutingAssembly();
            var assemblyFile = FileVersionInfo.GetVersionInfo(assembly.Location);
            Version = assemblyFile.FileVersion;
            // Only the version text block binds to this window, and it reads Version from here.
            VersionTextBlock.DataContext = this;
        }


        private void btnClose_Click(object sender, RoutedEventArgs e)
        {
            this.Hide();
        }

        private void WindowClosing(object sender, CancelEventArgs e)
        {
            // Cancelling the close keeps the window object usable; a truly closed WPF window
            // cannot be shown again.
            e.Cancel = true;
            this.Hide();
        }
    }
}
