/*
 * Serves public pages without authentication: Index renders its default view, and Error logs the
 * supplied key as a warning before rendering its view.
 */
using braraVio.Common.Diagnostics;
using System.Web.Mvc;

namespace braraVio.Web.Controllers
{
    [AllowAnonymous]
    public class HomeController : Controller
    {
        private static readonly log4net.ILog _logger = 
            braraVio.Common.Diagnostics.LoggerExtensions.Logger(typeof(HomeController));

        [AllowAnonymous]
        public ActionResult Index()
        {
            return View();
        }

        [AllowAnonymous]
        public ActionResult Error(string key)
        {
            _logger.Warn("Redirecting to error page with key '{0}'!", key);
            return View();
        }
    }
}
