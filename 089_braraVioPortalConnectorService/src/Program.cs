using System.ServiceProcess;

namespace braraVio.PortalConnector.Service
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        static void Main(string[] args)
        {
            // The constructor configures logging, builds the IoC container and registers this
            // instance before the service runs.
            ServiceBase[] ServicesToRun =
                new ServiceBase[]
                {
                    new PortalConnectorService()
                };
            // Blocks until the Windows service control manager stops all listed services.
            ServiceBase.Run(ServicesToRun);
        }
    }
}
