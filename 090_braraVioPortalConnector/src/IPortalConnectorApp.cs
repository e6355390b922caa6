using Autofac;

namespace braraVio.PortalConnector
{
    /// <summary>
    /// The application as its windows and view models see it (App): the IoC container and the
    /// "insight" switch of the command line.
    /// </summary>
    public interface IPortalConnectorApp
    {
        IContainer Container { get; }

        bool IsInsightEnabled { get; set; }
    }
}
