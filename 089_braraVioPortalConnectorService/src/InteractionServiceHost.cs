/*
 * Declares a WCF ServiceHost subclass that adds nothing beyond the base host.
 */
using System.ServiceModel;

namespace braraVio.PortalConnector.Service
{
    public class InteractionServiceHost : ServiceHost
    {
        /// <summary>
        /// Runs the base parameterless constructor, so no service type is set.
        /// </summary>
        public InteractionServiceHost()
        {
        }

    }
}
