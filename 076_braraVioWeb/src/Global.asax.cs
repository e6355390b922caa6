using System.Web;
using System.Web.Routing;
using Autofac;
using braraVio.Web.ComponentModel;
using braraVio.Web.Public;

namespace braraVio.Web
{
    /// <summary>
    /// The C# site's application (Mvc/Global.asax): at its start the log, the container, the
    /// routes and the provider pool.
    /// </summary>
    public class WebApiApplication : HttpApplication
    {
        public static ILifetimeScope Scope { get; private set; }

        protected void Application_Start()
        {
            log4net.Config.XmlConfigurator.Configure();
            Scope = IoCConfig.RegisterDependencies();
            RouteConfig.RegisterRoutes(RouteTable.Routes);
            Scope.Resolve<IProviderPool>().Initialize();
        }
    }
}
