/*
 * Serves an anonymous JSON status endpoint that reports how many web sessions the shared cache
 * holds. GetStatus resolves services through the MVC dependency resolver, fills an
 * OrgDataPoolStatus and returns it inside an AjaxQueryResult that starts out successful.
 */
using System;
using System.Threading.Tasks;
using System.Web;
using System.Web.Mvc;
using log4net;
using braraVio.Common.Cache;
using braraVio.Common.Diagnostics;
using braraVio.Web.ComponentModel;
using braraVio.Web.Data;
using braraVio.Web.Models;
using braraVio.Web.Public;

namespace braraVio.Web.Controllers {

 public class InsightController : Controller {

  private static readonly ILog _logger = LoggerExtensions.Logger(typeof(InsightController));

  [HttpGet]
  [AllowAnonymous]
   [OutputCache(Duration = 0, NoStore = true, Location = System.Web.UI.OutputCacheLocation.None, VaryByParam = "*")]
  public async Task<ActionResult> GetStatus(string key) {
   AjaxQueryResult result = new AjaxQueryResult(true);

   // The status object goes back to the client as Data; failures show up as Success false plus
   // the exception type name.
   OrgDataPoolStatus status = new OrgDataPoolStatus();

   try {

    IBraraVioCache cache = DependencyResolver.Current.GetService<IBraraVioCache>();

    status.CurrentSessions = cache.GetCount<IBraraVioWebSession>();
    result.Data = status;

    IProviderPool pool = DependencyResolver.Current.GetService<IProviderPool>();



   }
   catch (Exception error) {

    // Data is set before the pool is resolved, so a failure at that step still sends the filled
    // status along with Success false.
    _logger.Error(error, "FAILED retrieving the status!");

    result.Error = error.GetType().Name;

    result.Success = false;

   }

   return this.Json(result, JsonRequestBehavior.AllowGet);

  }

 }

}
