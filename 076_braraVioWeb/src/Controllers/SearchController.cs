/*
 * Offers a static helper that other controllers call to list a data type's search indexes, plus a
 * session keep-alive check.
 */
using System;
using System.Linq;
using System.Web.Mvc;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.OrgDataFacade.Public.Model;
using braraVio.Web.ComponentModel;
using braraVio.Web.Models;

namespace braraVio.Web.Controllers {

 public class SearchController : BraraVioWebController {

  private static ILog _logger = LoggerExtensions.Logger(typeof(SearchController));

  public static IAjaxQueryResult Indexes<T>(string name = null) where T : class, IOrgDataIdentification {

   // name only labels the log message when loading fails; it defaults to the type's name.
   if (string.IsNullOrEmpty(name)) {

    name = typeof(T).Name;

   }

   IAjaxQueryResult result = DependencyResolver.Current.GetService<IAjaxQueryResult>();

   try {

    var indexes = CurrentProvider.GetIndexesFor<T>().ToList();

    string tablename = CurrentProvider.GetTablename<T>();

    result.Data = indexes;

    result.Add("table", tablename);

    // The first index is reported as the active one, or null when the type has none. On failure
    // the result comes back without Data.
    result.Add("active", indexes.FirstOrDefault());

   }
   catch (Exception error) {

    _logger.Error(error, "FAILED retrieving indices for type '{0}'!", name);

   }

   return result;

  }

  [HttpGet]
  public override ActionResult IsAlive() {

   return this.Json(new AjaxQueryResult(IsSessionAlive()), JsonRequestBehavior.AllowGet);

  }

 }

}
