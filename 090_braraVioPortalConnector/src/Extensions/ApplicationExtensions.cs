/*
 * Returns the Autofac container of an Application, which must implement IPortalConnectorApp.
 */
using Autofac;

using System.Windows;

namespace braraVio.PortalConnector.Extensions {
    public static class ApplicationExtensions {
        public static IContainer Container(this Application self) => ((IPortalConnectorApp)(self)).Container;
    }
}
