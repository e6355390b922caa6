/*
 * Serves address records to the web client as JSON, reading and writing them through the session's
 * data provider (CurrentProvider). The client reads through index switching, paging, shortcut and
 * search queries, plus single-record reads, and writes through save and delete. Most actions build
 * their result object through DependencyResolver, fill Data, Relations, Success or Error, and
 * return JSON even on failure, so the client always receives a result object. Errors are turned
 * into resource messages rather than thrown, except in Search and CountryShortcutList, which log
 * and rethrow. Two field lists decide which columns the provider loads: a full list for single
 * records and a short list for lists.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ServiceModel;
using System.Threading.Tasks;
using System.Web.Mvc;
using System.Web.UI;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.OrgDataFacade.Public;
using braraVio.OrgDataFacade.Public.ComponentModel;
using braraVio.OrgDataFacade.Public.Diagnostics;
using braraVio.OrgDataFacade.Public.Model;
using braraVio.Web.ComponentModel;
using braraVio.Web.Models;
using braraVio.Web.Properties;
using Resources = braraVio.Web.Properties.Resources;

namespace braraVio.Web.Controllers
{
    /// <summary>
    /// The class-level cache settings stop responses from being cached, and Authorize applies to
    /// every action, so an unauthenticated request never reaches the provider.
    /// </summary>
    [OutputCache(Duration = 0, NoStore = true, VaryByParam = "*")]
    [Authorize]
    public class AddressController : BraraVioWebController, IBraraVioDataController
    {

        #region Variables

        /// <summary>
        /// One shared logger for all instances of this controller.
        /// </summary>
        private static readonly ILog _logger = LogManager.GetLogger(typeof(AddressController));

        /// <summary>
        /// Columns loaded for a full address record, used by GetEntry and GetNewRecord and returned
        /// by GetFieldnamesFor for IOrgDataAddress.
        /// </summary>
        private static readonly string[] _addressFieldNames = { "An", "Name", "Vorname", "Land", "LandFull",
            "Plz", "Ort", "Strasse", "Kurzname", "Referenz", "Sperrvermerk", "Titel", "Zusatz", "Telefon1",
            "Telefon2", "Telefax", "Telefax2", "EMail", "EMail2" };

        /// <summary>
        /// Shorter column set used by every list, index, shortcut and search query on
        /// IOrgDataShortAddress.
        /// </summary>
        private static readonly string[] _addressListFieldNames = { "Name", "Land", "Plz", "Ort", "Telefon1", "EMail", "Telefax" };

        /// <summary>
        /// Maps relation names to the expressions the provider resolves them with. GetRelations
        /// matches the keys against the provider's answer without regard to case.
        /// </summary>
        private static readonly IDictionary<string, string> _classRelations = new Dictionary<string, string>
        {
            {"Adressen", "Name()"},
            {"Ansprechpartner", "NamePerson()"},
            {"Vorgaenge", "Vorgaenge->Betreff"},
            {"Aktivitaeten", "Aktivitaeten->Betreff"}
        };

        /// <summary>
        /// The type check is an exact match, so only IOrgDataAddress and IOrgDataShortAddress get
        /// the fixed arrays. Any other type, including one that derives from them, gets the names
        /// of all properties in its type hierarchy.
        /// </summary>
        public static IEnumerable<string> GetFieldnamesFor<T>() where T:IOrgDataIdentification
        {
            if (typeof (IOrgDataAddress) == typeof (T))
                return _addressFieldNames;
            if (typeof (IOrgDataShortAddress) == typeof (T))
                return _addressListFieldNames;

            return typeof(T).GetPropertiesHierarchy().Select(s => s.Name);
        }

        #endregion

        #region Actions Methods

        [HttpPost]
        [OutputCache(Duration = 0, NoStore = true, Location = OutputCacheLocation.None, VaryByParam = "*")] 
        public async Task<ActionResult> ChangeIndex(string index, string key, int count = -1, int limit = -1, bool includeRelations = false)
        {
            _logger.Debug("==> ChangeIndex(index={0}, key={1}, count={2})");
            // The result is created outside the try blocks so that both the inner and the outer
            // catch can write an error into it before it is returned.
            var result = DependencyResolver.Current.GetService<IAjaxQueryResult>();
            try
            {
                // The provider is read once on the request thread, and that same instance is used
                // inside the background task.
                var provider = CurrentProvider;
                // All provider work runs inside Task.Run, and its own try/catch turns provider
                // failures into result.Error, so the outer catch only sees failures raised before
                // or around the task.
                await Task.Run(() =>
                {
                    try
                    {
                        result.Data = provider.ChangeIndex<IOrgDataShortAddress>(index, key, count, limit, _addressListFieldNames);
                        // Relations are resolved for the full address type even though the list
                        // itself holds short addresses, and they are left null unless the caller
                        // asks for them.
                        result.Relations = includeRelations
                            ? provider.GetCurrentRelationsResolved<IOrgDataAddress>(_classRelations)
                            : null;
                        // Shortcuts for the Name column are sent with every index change as an
                        // extra "shortcuts" entry.
                        result.Add("shortcuts", provider.GetListShortcuts<IOrgDataShortAddress>("Name"));
                        result.Success = true;
                    }
                    catch (Exception ex)
                    {
                        _logger.Error(ex, "FAILED async changing index to {0} on table Adressen!", index);
                        result.Error = Resources.Error_ProviderFailed;
                    }
                });
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "Failed changing index to {0} on table Adressen!");
                result.Error = Resources.Error_ProviderFailed;
            }
            return Json(result, JsonRequestBehavior.AllowGet);
        }

        [HttpDelete]
        public ActionResult Delete(string key)
        {
            _logger.Debug("==> Delete with key={0}", key);
            try
            {

                Guid gKey;
                // The key must parse as a Guid, but it is passed on as the original string. A
                // malformed key is answered with an invalid-key result and never reaches the
                // provider.
                if (!Guid.TryParse(key, out gKey))
                {
                    _logger.Error("FAILED converting string '{0}' to a Guid!", key);
                    return Json(new ControllerResult(false, Resources.Error_InvalidKey));
                }
                CurrentProvider.Delete<IOrgDataAddress>(key);
                return Json(new ControllerResult(true, Resources.Success_Deleting));
            }
            catch (AccessViolationException ex)
            {
                // An AccessViolationException sends its own message to the client and is not
                // logged. Every other exception is logged and replaced by the generic
                // delete-failed text.
                return Json(new ControllerResult(false, ex.Message));
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED deleting (Oid={0})!", key);
                return Json(new ControllerResult(false, Resources.Error_FailedDelete));
            }
        }

        [HttpGet]
        [OutputCache(Duration = 0, NoStore = true, Location = OutputCacheLocation.None, VaryByParam = "*")]
        public async Task<ActionResult> GetEntry(string key, bool includeRelations = false)
        {
            _logger.Debug("==> SingleAddress [id='{0}']", key);
            var result = DependencyResolver.Current.GetService<IAjaxQueryResult>();
            try
            {
                Guid oid;
                // TryParse leaves oid as Guid.Empty on failure, so an unparsable key continues
                // with whatever EmptyRequest returns for the empty Guid instead of failing.
                if (!Guid.TryParse(key, out oid))
                {
                    oid = oid.EmptyRequest();
                }
                var provider = CurrentProvider;
                await Task.Run(() =>
                {
                    try
                    {
                        result.Data = provider.GetSingleEntry<IOrgDataAddress>(oid, _addressFieldNames);
                        // A null result from the provider is reported as entry-not-found, not as a
                        // provider error.
                        if (result.Data != null)
                        {
                            result.Success = true;
                        }
                        else
                        {
                            result.Error = Resources.Error_EntryNotFound;
                        }
                    }
                    catch (Exception ex)
                    {
                        _logger.Error(ex, "FAILED ASYNC retrieving a single address with OID: {0}", key);
                        result.Error = Resources.Error_ProviderFailed;
                    }
                });
            }
            catch (BraraVioDataException)
            {
                result.ErrorReason = "8";
                result.Error = Resources.braraVioWeb_SessionExpired;
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED retrieving a single address with OID: {0}", key);
                result.Error = Resources.Error_ServerFailed;
            }
            return Json(result, JsonRequestBehavior.AllowGet);
        }

        [HttpGet]
        [OutputCache(Duration = 0, NoStore = true, Location = OutputCacheLocation.None, VaryByParam = "*")]
        public async Task<ActionResult> GetList(string key, int count = -1, string index = null, bool includeRelations = false)
        {
            _logger.Debug("==> AddressList");
            // Delegates to the generic base-class GetList, using the short field list and the
            // relation map.
            return await GetList<IOrgDataShortAddress>(CurrentProvider, _addressListFieldNames, _classRelations, key, count, index, includeRelations);
        }

        [HttpGet]
        [OutputCache(Duration = 0, NoStore = true, Location = OutputCacheLocation.None, VaryByParam = "*")]
        public ActionResult GetListByPosition(int skipPages, int count = -1, string oid = null, bool includeRelations = false)
        {
            _logger.Debug("==> AddressList");
            try
            {
                var result = DependencyResolver.Current.GetService<IAjaxQueryResult>();

                // Synchronous counterpart of the paging queries: skipPages and count are passed
                // unchanged to the provider together with the optional oid.
                result.Data = CurrentProvider.GetListByPosition<IOrgDataShortAddress>(skipPages, count, oid, _addressListFieldNames);
                result.Relations = includeRelations
                    ? CurrentProvider.GetCurrentRelationsResolved<IOrgDataAddress>(_classRelations)
                    : null;
                return Json(result, JsonRequestBehavior.AllowGet);
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "Failed loading the address list!");
                // On failure the client gets only an unsuccessful result with no message, and the
                // error goes to the log.
                return Json(new AjaxQueryResult(false), JsonRequestBehavior.AllowGet);
            }
        }

        [HttpGet]
        [OutputCache(Duration = 0, NoStore = true, Location = OutputCacheLocation.None, VaryByParam = "*")]
        public ActionResult GetListForShortcut(string key, int count, string index, bool includeRelations = false)
        {
            _logger.Debug("==> GetListForShortcut");
            try
            {
                var result = DependencyResolver.Current.GetService<IAjaxQueryResult>();

                // The shortcut key, count and index are passed unchanged to the provider.
                // Relations are added the same way as in GetListByPosition.
                result.Data = CurrentProvider.GetListForShortcut<IOrgDataShortAddress>(key, count, index, _addressListFieldNames);
                result.Relations = includeRelations
                    ? CurrentProvider.GetCurrentRelationsResolved<IOrgDataAddress>(_classRelations)
                    : null;
                return Json(result, JsonRequestBehavior.AllowGet);
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "Failed loading the address list!");
                return Json(new AjaxQueryResult(false), JsonRequestBehavior.AllowGet);
            }
        }

        [HttpGet]
        [OutputCache(Duration = 0, NoStore = true, Location = OutputCacheLocation.None, VaryByParam = "*")]
        public ActionResult GetListShortcuts(string shortcutColumn)
        {
            _logger.Debug("==> AddressShortcutList");
            try
            {
                var result = DependencyResolver.Current.GetService<IAjaxQueryResult>();

                // Unlike the other list actions this queries shortcuts on the full address type,
                // and on failure the exception message itself is sent to the client.
                result.Data = CurrentProvider.GetListShortcuts<IOrgDataAddress>(shortcutColumn);
                return Json(result, JsonRequestBehavior.AllowGet);
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED list shortcuts for addresses with index {0}!", shortcutColumn);
                return Json(new AjaxQueryResult(false) { Error = ex.Message }, JsonRequestBehavior.AllowGet);
            }
        }

        public ActionResult GetNewRecord()
        {
            // A new, empty address with the full address field list.
            return GetNewRecord<IOrgDataAddress>(_addressFieldNames);
        }

        [HttpGet]
        [OutputCache(Duration = 0, NoStore = true, Location = OutputCacheLocation.None, VaryByParam = "*")]
        public ActionResult GetRelations(string key)
        {
            var result = DependencyResolver.Current.GetService<IAjaxQueryResult>();
            try
            {
                // This one exact key value is replaced by null before the provider call, and all
                // other keys are passed unchanged.
                if (key == "00000000-0000-0000-0000-000000000001") key = null;
                var relations =
                    CurrentProvider.GetCurrentRelationsResolved<IOrgDataAddress>(_classRelations, key).ToList();
                // Data receives the relation names from _classRelations that the provider did not
                // return. For example, if only "Adressen" and "Vorgaenge" come back, Data lists
                // "Ansprechpartner" and "Aktivitaeten".
                result.Data =
                    _classRelations.Where(p => !relations.Any(s => s.Name.Equals(p.Key, StringComparison.InvariantCultureIgnoreCase)))
                        .Select(s => s.Key);
                result.Relations = relations;
            }
            catch (CommunicationObjectAbortedException)
            {
                result.Success = false;
                result.Error = Resources.Error_ProviderFailed;
            }
            catch (CommunicationObjectFaultedException)
            {
                result.Success = false;
                result.Error = Resources.Error_ProviderFailed;
            }
            catch (Exception e)
            {
                _logger.Error(e, "FAILED retrieving relations!");
                result.Success = false;
                result.Error = Resources.Error_ServerFailed;
            }
            return Json(result, JsonRequestBehavior.AllowGet);
        }

        [HttpGet]
        [OutputCache(Duration = 0, NoStore = true, Location = OutputCacheLocation.None, VaryByParam = "*")]
        public ActionResult Indexes()
        {
            // Index metadata comes from SearchController for the short address type, with null as
            // its argument.
            return Json(SearchController.Indexes<IOrgDataShortAddress>(null), JsonRequestBehavior.AllowGet);
        }

        [HttpGet]
        [OutputCache(Duration = 0, NoStore = true, Location = OutputCacheLocation.None, VaryByParam = "*")]
        [Authorize]
        public ActionResult Search(string value, string index, string table, int count, bool byIndex)
        {
            _logger.Debug("Starting QuerySearchResult(table={0}, index={1}), value={2}", table, index, value);
            var controllerResult = new AjaxQueryResult();
            try
            {
                // The byIndex flag is inverted before it reaches the provider, and the provider's
                // own Success flag is copied into the result.
                var controllerData = CurrentProvider.QuerySearchResult<IOrgDataShortAddress>(index, value, count, !byIndex, _addressListFieldNames);
                controllerResult.Data = controllerData;
                controllerResult.Success = controllerData.Success;
                return Json(controllerResult, JsonRequestBehavior.AllowGet);
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED QuerySearchResult(table={0}, index={1}), value={2}", table, index, value);
                // Rethrown after logging, so the client gets no JSON result object from this
                // action on failure.
                throw;
            }
        }


        /// <summary>
        /// Retrieves the countries list (for data or shortcuts)
        /// </summary>
        /// <returns></returns>
        [HttpGet]
        public ActionResult CountryList(string key)
        {
            _logger.Debug("==> CountryList");
            try
            {
                var prov = CurrentProvider;
                // Both the key and each German country name are lowercased, which makes the prefix
                // match case-insensitive. For example, the key "Dä" becomes "dä" and matches
                // "Dänemark".
                var lkey = string.IsNullOrEmpty(key) ? "" : key.ToLower();
                // An empty or null key returns every country, and in both branches the list is
                // sorted by German name.
                var list = string.IsNullOrEmpty(key)
                    ? prov.GetCountries().OrderBy(p => p.NameGerman)
                    : prov.GetCountries().Where(f => f.NameGerman.ToLower().StartsWith(lkey)).OrderBy(p => p.NameGerman);
                return Json(new AjaxQueryResult(true) { Data = list }, JsonRequestBehavior.AllowGet);
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED retrieving the list of countries!");
                return Json(new AjaxQueryResult(false) { Error = Resources.Error_LoadCountryList }, JsonRequestBehavior.AllowGet);
            }
        }

        /// <summary>
        /// Retrieves the countries list (shortcut list!)
        /// </summary>
        /// <returns></returns>
        [HttpGet]
        [OutputCache(Duration = 0, NoStore = true, Location = OutputCacheLocation.None, VaryByParam = "*")]
        public ActionResult CountryShortcutList(string column)
        {
            _logger.Debug("==> CountryShortcutList");
            try
            {
                // The shortcut list is returned bare, not wrapped in an AjaxQueryResult, and
                // errors are logged and rethrown.
                var list = CurrentProvider.GetListShortcuts<IOrgDataCountry>(column);
                return Json(list, JsonRequestBehavior.AllowGet);
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED retrieving the list of country shortcuts!");
                throw;
            }
        }

        [HttpGet]
        public override ActionResult IsAlive()
        {
            _logger.Debug("Checking IsAlive on session");
            // The session state from IsSessionAlive is passed straight into the result
            // constructor.
            return Json(new AjaxQueryResult(IsSessionAlive()), JsonRequestBehavior.AllowGet);
        }

        [HttpPost]
        public ActionResult Save(JsonDataWrapper wrapper)
        {
            _logger.Debug("==> SaveAddress");
            // A missing wrapper or empty Data string is rejected before any provider call.
            if (wrapper == null || String.IsNullOrEmpty(wrapper.Data))
            {
                return FormatControllerResult("Save", Resources.Error_TitleFull, Resources.Error_NoDataFromClient, null);
            }
            try
            {
                // The instance from the resolver is only used for its runtime type, so JSON is
                // deserialized into the concrete class registered for IOrgDataAddress, and the
                // variable is then replaced.
                var address = DependencyResolver.Current.GetService<IOrgDataAddress>();
                var deserializer =
                    new Newtonsoft.Json.JsonSerializer
                    {
                        DateFormatHandling = Newtonsoft.Json.DateFormatHandling.IsoDateFormat,
                        DateParseHandling = Newtonsoft.Json.DateParseHandling.DateTime,
                        MissingMemberHandling = Newtonsoft.Json.MissingMemberHandling.Ignore
                    };
                using (var jr = new Newtonsoft.Json.JsonTextReader(new System.IO.StringReader(wrapper.Data)))
                {
                    address = deserializer.Deserialize(jr, address.GetType()) as IOrgDataAddress;
                }
                var saveResult = CurrentProvider.Save(address);
                var result = new ControllerResult();
                // A null save result leaves only the failure message set. Otherwise the data,
                // field errors and success flag are copied from the provider's result.
                if (saveResult == null)
                {
                    result.Message = Resources.Error_FailedSaving;
                }
                else
                {
                    result.Data = saveResult.Result;
                    result.Errors = saveResult.Errors;
                    result.IsSuccess = saveResult.Success;
                    result.Message = saveResult.Success ? Resources.Success_Saving : Resources.Error_FailedSaving;
                }
                return Json(result);
            }
            catch (Exception ex)
            {
                // Any exception during deserializing or saving is formatted through
                // FormatControllerResult with the save-failed text.
                return FormatControllerResult("Save OrgDataAddress", Resources.Error_TitleFull, Resources.Error_FailedSaving, ex);
            }
        }

        #endregion
    }
}
