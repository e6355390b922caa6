using System.Web.Mvc;
using System.Web.Routing;

namespace braraVio.Web
{
    /// <summary>
    /// The site's routes: the error page, the login of a domain's provider (/Account/Login/domain/provider,
    /// or /domain/provider as the LoginUrl cookie and the device caps page send it) and the controllers' actions.
    /// </summary>
    public static class RouteConfig
    {
        public static void RegisterRoutes(RouteCollection routes)
        {
            routes.IgnoreRoute("{resource}.axd/{*pathInfo}");
            routes.MapRoute("Error", "Error", new { controller = "Home", action = "Error" });
            routes.MapRoute("Login", "Account/Login/{arg1}/{arg2}", new { controller = "Account", action = "Login", arg1 = UrlParameter.Optional, arg2 = UrlParameter.Optional });
            routes.MapRoute("Default", "{controller}/{action}/{id}", new { controller = "Home", action = "Index", id = UrlParameter.Optional },
                            new { controller = "Account|Activity|Address|Contact|Home|Insight|Mobile|Process|Search|Workspace" });
            routes.MapRoute("Service", "{arg1}/{arg2}", new { controller = "Account", action = "Login", arg2 = UrlParameter.Optional });
        }
    }
}
