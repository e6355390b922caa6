/*
 * Chooses the workspace page to show from a fixed set of predefined workspace models. Index sends
 * mobile browsers to MobileIndex. It maps a NoBraraVioDataUserException to the login page and any
 * other failure to the error page.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.Mvc;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.OrgDataFacade.Public.Model;
using braraVio.Web.ComponentModel;
using braraVio.Web.Diagnostics;
using braraVio.Web.Models;

namespace braraVio.Web.Controllers {
 public class WorkspaceController : BraraVioWebController {

  private static readonly ILog _logger = LogManager.GetLogger(typeof(WorkspaceController));

  [Authorize]
  public ActionResult Index(string id) {

   if (Request.Browser.IsMobileDevice) {

    return RedirectToAction("MobileIndex", "Workspace");

   }


   try {

    return View(GetWorkspaceModel());

   }
   catch (NoBraraVioDataUserException) {

    return RedirectToAction("Login", "Account");

   }
   catch (Exception error) {

    _logger.Error(error, "FAILED reading the user from the cache!");

    return RedirectToAction("Error", "Account");

   }

  }

  [HttpGet]
  public override ActionResult IsAlive() {

   return this.Json(new AjaxQueryResult(IsSessionAlive()), JsonRequestBehavior.AllowGet);

  }

  public ActionResult Adressen(string id) {

   WorkspaceModel model = GetWorkspaceModel();

   return View(model.Name, model);

  }

  public ActionResult Vorgaenge(string id) {

   // The process workspace is the second predefined model and the default workspace is the first,
   // so both depend on the collection's order.
   WorkspaceModel model = WorkspaceModel.PredefinedWorkspaceModels.ToArray()[1].Value;

   return View(model.Name, model);

  }

  public ActionResult Select(string area, string id) {

   return View("Index");

  }

  public ActionResult MobileIndex() {

   return View();

  }

  /// <summary>
  /// Returns the first predefined model. If the collection is empty the index throws, and Index
  /// turns that into the error page.
  /// </summary>
  private WorkspaceModel GetWorkspaceModel() {

   return WorkspaceModel.PredefinedWorkspaceModels.ToArray()[0].Value;

  }

 }

}
