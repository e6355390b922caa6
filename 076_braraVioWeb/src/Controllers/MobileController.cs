/*
 * Renders the mobile navigation pages for addresses, contacts, processes and activities. Each
 * action builds a MobileNavigationModel around the matching data service from the dependency
 * resolver and sets its home, back and next links and visibility. It takes the OID from the route
 * only when it is a usable Guid, then copies the static cookie-to-OID table into the model before
 * returning the view. The four actions differ only in the service, the link targets and the button
 * flags. The activity page is the last step, so it hides Next and passes the activity cookie name
 * instead.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.Web.Mvc;
using braraVio.Common.Extensions;
using braraVio.OrgDataFacade.Public.Model;
using braraVio.Web.Models;
using braraVio.Web.Properties;

namespace braraVio.Web.Controllers {
 public class MobileController : Controller {

  public const string ActivityCookieName = "ActivityOid";

  public const string AddressCookieName = "AddressOid";

  public const string ContactCookieName = "ContactOid";

  public const string ProcessCookieName = "ProcessOid";

  /// <summary>
  /// Maps each navigation cookie name to the same fixed OID string. The table is only read, and
  /// every action copies all four pairs into its model.
  /// </summary>
  private static readonly IDictionary<string, string> _oidModel = new Dictionary<string, string> {
   {AddressCookieName, "00000000-0000-0000-0000-000000000001"},
   {ContactCookieName, "00000000-0000-0000-0000-000000000001"},
   {ProcessCookieName, "00000000-0000-0000-0000-000000000001"},
   {ActivityCookieName, "00000000-0000-0000-0000-000000000001"}
  };

  /// <summary>
  /// Index has no page of its own and sends the mobile entry point to the address page.
  /// </summary>
  public ActionResult Index() {

   return this.RedirectToAction("Adressen");

  }

  public ActionResult Adressen(string id) {

   MobileNavigationModel model =
    new MobileNavigationModel(DependencyResolver.Current.GetService<IOrgDataShortAddress>()) {
     HomeLink = "/mobile/kontakte",
     HomeText = Resources.PageDialog_Contacts,
     NextLink = "/mobile/vorgaenge",
     NextText = Resources.PageDialog_Processes,
     IsBackVisible = false,
     IsHomeVisible = true,
     IsNextVisible = true
    };

   Guid oid;

   // The OID from the route is used only when it parses and IsEmptyGuid returns false; otherwise
   // CurrentOid stays unset.
   if (Guid.TryParse(id, out oid) && !oid.IsEmptyGuid()) {

    model.CurrentOid = oid.ToStringWithoutBraces();

   }

   // Pairs are added one at a time into the model's existing Entities collection, so that
   // collection must already exist once the constructor has run.
   foreach (KeyValuePair<string, string> entity in _oidModel) {

    model.Entities.Add(entity);

   }

   return this.View(model);

  }

  public ActionResult Kontakte(string id) {

   MobileNavigationModel model =
    new MobileNavigationModel(DependencyResolver.Current.GetService<IOrgDataContact>()) {
     HomeLink = "/mobile/adressen",
     HomeText = Resources.PageDialog_Addresses,
     NextLink = "/mobile/vorgaenge",
     NextText = Resources.PageDialog_Processes,
     IsBackVisible = false,
     IsHomeVisible = true,
     IsNextVisible = true
    };

   Guid oid;

   if (Guid.TryParse(id, out oid) && !oid.IsEmptyGuid()) {

    model.CurrentOid = oid.ToStringWithoutBraces();

   }

   foreach (KeyValuePair<string, string> entity in _oidModel) {

    model.Entities.Add(entity);

   }

   return this.View(model);

  }

  /// <summary>
  /// Vorgaenge sets a back link to contacts but keeps IsBackVisible false, so only Home and Next
  /// are shown.
  /// </summary>
  public ActionResult Vorgaenge(string id) {

   MobileNavigationModel model =
    new MobileNavigationModel(DependencyResolver.Current.GetService<IOrgDataProcess>()) {
     HomeLink = "/mobile/adressen",
     HomeText = Resources.PageDialog_Addresses,
     BackLink = "/mobile/kontakte",
     BackText = Resources.PageDialog_Contacts,
     NextLink = "/mobile/aktivitaet",
     NextText = Resources.PageDialog_Activities,
     IsBackVisible = false,
     IsHomeVisible = true,
     IsNextVisible = true
    };

   Guid oid;

   if (Guid.TryParse(id, out oid) && !oid.IsEmptyGuid()) {

    model.CurrentOid = oid.ToStringWithoutBraces();

   }

   foreach (KeyValuePair<string, string> entity in _oidModel) {

    model.Entities.Add(entity);

   }

   return this.View(model);

  }

  public ActionResult Aktivitaet(string id) {

   MobileNavigationModel model =
    new MobileNavigationModel(DependencyResolver.Current.GetService<IOrgDataActivity>()) {
     HomeLink = "/mobile/adressen",
     HomeText = Resources.PageDialog_Addresses,
     BackLink = "/mobile/vorgaenge",
     BackText = Resources.PageDialog_Processes,
     NextText = "",
     NextCookieName = ActivityCookieName,
     IsBackVisible = true,
     IsHomeVisible = true,
     IsNextVisible = false
    };

   Guid oid;

   if (Guid.TryParse(id, out oid) && !oid.IsEmptyGuid()) {

    model.CurrentOid = oid.ToStringWithoutBraces();

   }

   foreach (KeyValuePair<string, string> entity in _oidModel) {

    model.Entities.Add(entity);

   }

   return this.View(model);

  }

 }

}
