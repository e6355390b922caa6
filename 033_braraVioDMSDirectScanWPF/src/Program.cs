using System;
using braraVio.DMS_DirectScanWPF.Automation;

namespace braraVio.DMS_DirectScanWPF
{
    /// <summary>
    /// The scan program as the COM local server that the CRM starts: it registers its class
    /// factory (ProgId braraVio.DMS_DirectScanWPFProgId), runs the WPF application whose dispatcher
    /// Application.ScanDocumentAndSaveToDatabase posts to, and withdraws the factory at the end.
    /// </summary>
    public static class Program
    {
        [STAThread]
        public static void Main()
        {
            var application = new System.Windows.Application { ShutdownMode = System.Windows.ShutdownMode.OnExplicitShutdown };
            var server = new ComAutomationServer();
            server.Register();
            try
            {
                application.Run();
            }
            finally
            {
                server.Unregister();
            }
        }
    }
}
