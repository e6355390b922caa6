/*
 * Serves contact records as JSON to an authorized web client: listing, paging, shortcut and index
 * navigation, searching, loading one entry, creating a blank record, saving and deleting. Most
 * actions call CurrentProvider and pass one of the two static field-name arrays to choose which
 * columns come back. When relations are requested, most of them also resolve the shared
 * _classRelations map. ChangeIndex and GetEntry run their provider calls inside Task.Run,
 * capturing the provider in a local first. Actions that call the provider directly catch
 * exceptions, log them, and return a result object with Success false rather than an HTTP error.
 */
using log4net;
using Newtonsoft.Json;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.OrgDataFacade.Public.Model;
using braraVio.Web.ComponentModel;
using braraVio.Web.Models;
using braraVio.Web.Properties;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using System.Web.Mvc;

namespace braraVio.Web.Controllers
{
    [Authorize]
    public class ContactController : BraraVioWebController, IBraraVioDataController
    {
        private static readonly ILog _logger = LogManager.GetLogger(typeof(ContactController));

        /// <summary>
        /// Column list requested when one full contact is loaded in GetEntry. GetFieldnamesFor
        /// returns it for IOrgDataContact, which is how GetNewRecord gets its blank-record fields.
        /// </summary>
        private static readonly string[] _fullContactFieldNames =
        {
            "AdressID",
            "Vorname",
            "Name",
            "Abteilung",
            "Funktion",
            "Geburtstag",
            "Hauptansprechpartner",
            "VIP",
            "Frauherr",
            "Titel",
            "Telefon",
            "Telefax",
            "TelefonMobil",
            "EMail",
            "EMail2",
            "TelefonPrivat",
            "TelefonMobilPrivat",
            "TelefaxPrivat",
            "Memo",
            "EMailPrivat",
            "EMailPrivat2",
            "PhonePerson"
        };

        /// <summary>
        /// Smaller column set used by every list, search, shortcut and index-change query in this
        /// controller, and also passed to the base GetList. GetFieldnamesFor returns it for
        /// IOrgDataShortContact.
        /// </summary>
        private static readonly string[] _shortContactsListNames =
        {
            "Frauherr",
            "Name",
            "Vorname",
            "Funktion",
            "Abteilung",
            "Telefon",
            "EMail"
        };

        /// <summary>
        /// Maps each related class to the expression the provider resolves for it when relations
        /// are requested. GetEntry builds its own one-entry map, so changes here do not reach
        /// single-entry loads.
        /// </summary>
        private static readonly IDictionary<string, string> _classRelations =
            new Dictionary<string, string>
            {
                {"Adressen", "Name()"},
                {"Ansprechpartner", "NamePerson()"},
                {"Vorgaenge", "Vorgaenge->Betreff"},
                {"Aktivitaeten", "Aktivitaeten->Betreff"}
            };

        /// <summary>
        /// Gets the field names for the specified type.
        /// </summary>
        /// <typeparam name="T">The type to create the field list for.</typeparam>
        /// <returns>list of field names for the specified type</returns>
        public static IEnumerable<string> GetFieldnamesFor<T>() where T : IOrgDataIdentification
        {
            var t = typeof(T);

            // The comparison is exact type equality, so a type that merely extends IOrgDataContact
            // does not match here and falls through to reflection below.
            if (typeof(IOrgDataContact) == t)
            {
                return _fullContactFieldNames;
            }

            if (typeof(IOrgDataShortContact) == t)
            {
                return _shortContactsListNames;
            }

            // For any other type, the names of all properties reported by GetPropertiesHierarchy
            // are returned. The Select is lazy and runs only when the caller enumerates it.
            return t.GetPropertiesHierarchy().Select(s => s.Name);
        }

        [HttpPost]
        public async Task<ActionResult> ChangeIndex(string index, string key, int count = -1, int limit = -1, bool includeRelations = false)
        {
            _logger.Debug("==> ChangeIndex(index={0}, key={1}, count={2})", index, key, count);
            // The result object comes from the dependency resolver. The lambda below fills it on a
            // pool thread, and it is serialized only after the await has completed.
            var result = DependencyResolver.Current.GetService<IAjaxQueryResult>();

            try
            {
                // The provider is read once and captured, so the background lambda uses the
                // instance seen on the request thread instead of reading CurrentProvider itself.
                var provider = CurrentProvider;

                await Task.Run(() =>
                {
                    try
                    {
                        // Moves the provider's list to the given index and key and returns
                        // short-contact rows. The -1 defaults for count and limit are passed
                        // through unchanged.
                        result.Data = provider.ChangeIndex<IOrgDataShortContact>(index, key, count, limit, _shortContactsListNames);
                        result.Relations = includeRelations
                            ? provider.GetCurrentRelationsResolved<IOrgDataContact>(_classRelations, null)
                            : null;
                        // Shortcuts are always computed on the "Name" field, whatever index was
                        // passed. They go into the result under the "shortcuts" key.
                        result.Add("shortcuts", provider.GetListShortcuts<IOrgDataShortContact>("Name"));
                        // Success is set only after all three provider calls finish. Any exception
                        // clears Success.
                        result.Success = true;
                    }
                    catch (Exception ex)
                    {
                        // This inner catch handles provider failures inside the lambda. The outer
                        // catch handles failures outside it, such as reading CurrentProvider.
                        _logger.Error(ex, string.Format("FAILED async changing index to {0} on table AnsprechPartner!", index));
                        result.Success = false;
                        result.Error = Resources.Error_ProviderFailed;
                    }
                });

            }
            catch (Exception ex)
            {
                _logger.Error(ex, string.Format("Failed changing index to {0} on table AnsprechPartner!", index));
                result.Success = false;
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
                Guid oid;
                // The key must parse as a Guid before Delete is called. The provider still
                // receives the original string, not the parsed value.
                if (!Guid.TryParse(key, out oid))
                {
                    _logger.Error("FAILED converting string '{0}' to a Guid!", key);

                    return Json(new ControllerResult(false, Resources.Error_InvalidKey));
                }

                CurrentProvider.Delete<IOrgDataContact>(key);

                return Json(new ControllerResult(true, Resources.Success_Deleting));
            }
            catch (AccessViolationException ex)
            {
                // The exception message is returned to the client unchanged, and this branch
                // writes nothing to the log.
                return Json(new ControllerResult(false, ex.Message));
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED deleting (Oid={0})!", key);

                return Json(new ControllerResult(false, Resources.Error_FailedDelete));
            }
        }

        [HttpGet]
        public async Task<ActionResult> GetEntry(string key, bool includeRelations = false)
        {
            // Starts as a success. Every failure path, inside or outside the lambdas, sets Success
            // to false explicitly.
            var result = new AjaxQueryResult(true);

            try
            {
                Guid oid;
                if (!Guid.TryParse(key, out oid))
                {
                    _logger.Error("FAILED converting string '{0}' to a Guid!", key);
                    result.Error = Resources.Error_InvalidKey;
                    result.Success = false;

                    return Json(result, JsonRequestBehavior.AllowGet);
                }

                var provider = CurrentProvider;

                // The lambda returns null both when no entry is found and when the provider
                // throws. It has already set Error and Success on the shared result, so
                // result.Data ends up null in those cases.
                var address = await Task.Run(() =>
                {
                    try
                    {
                        var types = provider.GetSingleEntry<IOrgDataContact>(oid, _fullContactFieldNames);
                        if (types != null)
                        {
                            return types;
                        }

                        result.Error = Resources.Error_EntryNotFound;
                        result.Success = false;

                        return null;
                    }
                    catch (Exception ex)
                    {
                        _logger.Error(ex, "FAILED ASYNC retrieving a single address with OID: {0}", key);
                        result.Error = Resources.Error_ProviderFailed;
                        result.Success = false;

                        return null;
                    }
                });

                result.Data = address;

                // Relations are still requested even if loading the entry failed. A failure here
                // only yields null relations and leaves Success unchanged.
                if (includeRelations)
                {
                    // Only the "Adressen" relation is resolved here, unlike the four entries in
                    // _classRelations.
                    var relations = new Dictionary<string, string>
                    {
                        {"Adressen", "Name()"}
                    };

                    result.Relations = await Task.Run(() =>
                    {
                        try
                        {
                            return provider.GetCurrentRelationsResolved<IOrgDataContact>(relations, null);
                        }
                        catch (Exception ex)
                        {
                            _logger.Error(ex, "FAILED getting the relations!");
                            return null;
                        }
                    });
                }

            }
            catch (ObjectDisposedException)
            {
                // A disposed channel is logged as a warning and reported as a provider failure
                // rather than an invalid key.
                _logger.Warn("FAILED loading contact: the channel has been disposed!");
                result.Error = Resources.Error_ProviderFailed;
                result.Success = false;
            }
            catch (Exception ex)
            {
                // Any other exception is reported to the client as an invalid key.
                _logger.Error(ex, "FAILED loading contact for OID '{0}'!", key);
                result.Error = Resources.Error_InvalidKey;
                result.Success = false;
            }

            return Json(result, JsonRequestBehavior.AllowGet);
        }

        [HttpGet]
        public async Task<ActionResult> GetList(string key, int count = -1, string index = null, bool includeRelations = false)
        {
            if (string.IsNullOrEmpty(key))
            {
                // A null or empty key is replaced by this fixed literal. GetRelations maps the
                // same literal back to null.
                key = "00000000-0000-0000-0000-000000000001";
            }

            var provider = CurrentProvider;

            // Delegates to the base generic GetList with the full contact type, the short column
            // list and the shared relation map.
            return await GetList<IOrgDataContact>(provider, _shortContactsListNames, _classRelations, key, count, index, includeRelations);
        }

        [HttpGet]
        [OutputCache(Duration = 0, NoStore = true, Location = System.Web.UI.OutputCacheLocation.None, VaryByParam = "*")]
        public ActionResult GetListByPosition(int skipPages, int count = -1, string oid = null, bool includeRelations = false)
        {
            _logger.Debug("==> ContactsList");
            var result = DependencyResolver.Current.GetService<IAjaxQueryResult>();

            try
            {
                // Skips skipPages pages of count rows, positioned by oid, and returns
                // short-contact rows.
                result.Data = CurrentProvider.GetListByPosition<IOrgDataShortContact>(skipPages, count, oid, _shortContactsListNames);
                result.Relations = includeRelations
                    ? CurrentProvider.GetCurrentRelationsResolved<IOrgDataContact>(_classRelations, null)
                    : null;
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "Failed loading the address list!");
                result.Success = false;
            }

            return Json(result, JsonRequestBehavior.AllowGet);
        }

        [HttpGet]
        public ActionResult GetListForShortcut(string key, int count, string index = null, bool includeRelations = false)
        {
            _logger.Debug("==> GetListForShortcut");
            var result = DependencyResolver.Current.GetService<IAjaxQueryResult>();

            try
            {
                // Returns up to count short-contact rows for the shortcut key, optionally under
                // the given index.
                result.Data = CurrentProvider.GetListForShortcut<IOrgDataShortContact>(key, count, index, _shortContactsListNames);
                result.Relations = includeRelations ? CurrentProvider.GetCurrentRelationsResolved<IOrgDataContact>(_classRelations, null) : null;
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "Failed loading the address list!");
                result.Success = false;
            }

            return Json(result, JsonRequestBehavior.AllowGet);
        }

        [HttpGet]
        public ActionResult GetListShortcuts(string index)
        {
            var result = DependencyResolver.Current.GetService<IAjaxQueryResult>();
            try
            {
                // Here the shortcuts use the index argument, unlike ChangeIndex, which always uses
                // "Name". On failure the exception message becomes the error text.
                result.Data = CurrentProvider.GetListShortcuts<IOrgDataShortContact>(index);
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED list shortcuts for contacts with index {0}!", index);
                result.Success = false;
                result.Error = ex.Message;
            }

            return Json(result, JsonRequestBehavior.AllowGet);
        }

        [HttpGet]
        public ActionResult GetNewRecord()
        {
            // The blank record is built from the full contact field list returned by
            // GetFieldnamesFor.
            return GetNewRecord<IOrgDataContact>(GetFieldnamesFor<IOrgDataContact>());
        }

        [HttpGet]
        public ActionResult GetRelations(string key)
        {
            var result = DependencyResolver.Current.GetService<IAjaxQueryResult>();

            try
            {
                // The fixed literal that GetList uses as its default key becomes null here before
                // relations are resolved. This call uses IOrgDataShortContact, whereas the other
                // actions resolve relations on IOrgDataContact.
                if (key == "00000000-0000-0000-0000-000000000001")
                {
                    key = null;
                }

                result.Relations = CurrentProvider.GetCurrentRelationsResolved<IOrgDataShortContact>(_classRelations, key);
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED retrieving relations!");
                result.Success = false;
                result.Error = ex.Message;
            }

            return Json(result, JsonRequestBehavior.AllowGet);
        }

        [HttpGet]
        public ActionResult Index()
        {
            // The redirect carries no key, so GetList substitutes its default literal.
            return RedirectToAction("GetList", controllerName: "Contact");
        }

        [HttpGet]
        public ActionResult Indexes()
        {
            // The index list comes from SearchController's static helper, called with null.
            return Json(SearchController.Indexes<IOrgDataShortContact>(null), JsonRequestBehavior.AllowGet);
        }

        [HttpGet]
        public override ActionResult IsAlive()
        {
            // Success mirrors IsSessionAlive, so the client can poll session state.
            return Json(new AjaxQueryResult(IsSessionAlive()), JsonRequestBehavior.AllowGet);
        }

        [HttpPost]
        public ActionResult Save(JsonDataWrapper wrapper)
        {
            _logger.Debug("==> Save Contact");

            // A null wrapper or empty Data returns an error result before any deserialization.
            if (string.IsNullOrEmpty(wrapper?.Data))
            {
                return FormatControllerResult("Save Contact", Resources.Error_TitleFull, Resources.Error_NoDataFromClient, null);
            }

            try
            {
                // The resolved instance serves only to supply the concrete type for
                // deserialization. The deserialized object then replaces it.
                var data = DependencyResolver.Current.GetService<IOrgDataContact>();

                // Dates are read as ISO format, and unknown JSON members are ignored. JSON nulls
                // are skipped, so those properties keep the new object's defaults.
                var serializer = new JsonSerializer
                {
                    DateFormatHandling = DateFormatHandling.IsoDateFormat,
                    DateParseHandling = DateParseHandling.DateTime,
                    MissingMemberHandling = MissingMemberHandling.Ignore,
                    NullValueHandling = NullValueHandling.Ignore
                };

                using (var jsonReader = new JsonTextReader(new System.IO.StringReader(wrapper.Data)))
                {
                    data = serializer.Deserialize(jsonReader, data.GetType()) as IOrgDataContact;
                }

                // The provider's Success, Result and Errors are copied into the ControllerResult,
                // and Success also selects the message text.
                var result = CurrentProvider.Save(data);

                return Json(new ControllerResult(result.Success)
                {
                    Data = result.Result,
                    Errors = result.Errors,
                    IsSuccess = result.Success,
                    Message = result.Success ? Resources.Success_Saving : Resources.Error_FailedSaving
                },
                JsonRequestBehavior.AllowGet);
            }
            catch (Exception ex)
            {
                return FormatControllerResult("Save Contact", Resources.Error_TitleFull, Resources.Error_FailedSaving, ex);
            }

        }

        [HttpGet]
        [Authorize]
        [OutputCache(Duration = 0, NoStore = true, Location = System.Web.UI.OutputCacheLocation.None, VaryByParam = "*")]
        public ActionResult Search(string value, string index, string table, int count, bool byIndex)
        {
            _logger.Debug("Starting QuerySearchResult(table={0}, index={1}), value={2}", table, index, value);
            var result = DependencyResolver.Current.GetService<IAjaxQueryResult>();

            try
            {
                // byIndex is inverted before being passed to the provider. The table argument is
                // only logged.
                result.Data = CurrentProvider.QuerySearchResult<IOrgDataShortContact>(index, value, count, !byIndex, _shortContactsListNames);
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED QuerySearchResult(table={0}, index={1}), value={2}", table, index, value);
                result.Success = false;
                result.Error = ex.Message;
            }

            return Json(result, JsonRequestBehavior.AllowGet);
        }
    }
}
