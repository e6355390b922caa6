/*
 * Serves the JSON and page endpoints for process records (table Vorgaenge) to authorized users.
 * Most actions resolve an IAjaxQueryResult from the dependency resolver and call CurrentProvider
 * with IOrgDataProcess and a fixed field list. They can also attach resolved relations from the
 * class-relation map, then return the result as JSON. Errors are logged and turned into localized
 * resource messages instead of exceptions. The async actions read CurrentProvider first and run
 * the provider work in a Task.Run task. Delete and Save return a ControllerResult instead, and
 * Save turns the client's JSON string into a concrete process object before handing it to the
 * provider.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Web;
using System.Web.Mvc;
using log4net;
using Newtonsoft.Json;
using braraVio.Common.Cache;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.OrgDataFacade.Public;
using braraVio.OrgDataFacade.Public.ComponentModel;
using braraVio.OrgDataFacade.Public.Model;
using braraVio.Web.ComponentModel;
using braraVio.Web.Models;
using braraVio.Web.Properties;

namespace braraVio.Web.Controllers {

 [Authorize]
 public class ProcessController : BraraVioWebController, IBraraVioDataController {

  private static readonly ILog _logger = LogManager.GetLogger(typeof(ContactController));

  /// <summary>
  /// These are the list columns; the single-record set below adds Kurzbeschreibung to the same
  /// four.
  /// </summary>
  private static readonly string[] _processListFieldNames = new string[] {"Betreff", "Abgeschlossen", "Start", "Verantwortlich"};

  private static readonly string[] _processFieldNames = new string[] {"Betreff", "Abgeschlossen", "Start", "Verantwortlich", "Kurzbeschreibung"};

  /// <summary>
  /// Keys are related table names and values are the expressions passed to
  /// GetCurrentRelationsResolved. Every list action that includes relations shares this map.
  /// </summary>
  private static readonly IDictionary<string, string> _classRelations = new Dictionary<string, string> {
   {"Adressen", "Name()"},
   {"Ansprechpartner", "NamePerson()"},
   {"Vorgaenge", "Vorgaenge->Betreff"},
   {"Aktivitaeten","Aktivitaeten->Betreff"}
  };

  /// <summary>
  /// Processes get the fixed five-name detail list. Any other type falls back to the names of all
  /// properties that GetPropertiesHierarchy returns for it.
  /// </summary>
  public static IEnumerable<string> GetFieldnamesFor<T>() where T : IOrgDataIdentification {

   if (typeof(IOrgDataProcess) == typeof(T)) {

    return _processFieldNames;

   }

   return typeof(T).GetPropertiesHierarchy().Select(s => s.Name);

  }

  [HttpPost]
  public async Task<ActionResult> ChangeIndex(string index, string key, int count = -1, int limit = -1,
   bool includeRelations = false) {

   _logger.Debug("==> ChangeIndex(index={0}, key={1}, count={2})");

   IAjaxQueryResult result = DependencyResolver.Current.GetService<IAjaxQueryResult>();

   try {

    // CurrentProvider is read here on the request thread, and the task lambda uses this captured
    // instance.
    IOrgDataProvider provider = CurrentProvider;

    await Task.Run(() => {

     // This inner catch handles provider errors inside the task, while the outer one only sees
     // failures outside it. A provider error therefore sets Error but leaves Success as the
     // resolved result had it.
     try {

      result.Data = provider.ChangeIndex<IOrgDataProcess>(index, key, count, limit,
       _processListFieldNames);

      result.Relations = includeRelations
       ? provider.GetCurrentRelationsResolved<IOrgDataProcess>(_classRelations)
       : null;

      // Shortcuts are computed on the Betreff field and sent as the extra "shortcuts" entry next
      // to Data.
      result.Add("shortcuts", provider.GetListShortcuts<IOrgDataProcess>("Betreff"));

      result.Success = true;

     }
     catch (Exception error) {

      _logger.Error(error, string.Format("FAILED async changing index to {0} on table Vorgaenge!", index));

      result.Error = Resources.Error_ProviderFailed;

     }

    });

   }
   catch (Exception error) {

    _logger.Error(error, string.Format("Failed changing index to {0} on table Vorgaenge!", index));

    result.Error = Resources.Error_ProviderFailed;

   }

   return this.Json(result, JsonRequestBehavior.AllowGet);

  }

  [HttpGet]
  public async Task<ActionResult> GetEntry(string key, bool includeRelations = false) {

   IAjaxQueryResult result = DependencyResolver.Current.GetService<IAjaxQueryResult>();

   try {

    Guid oid;

    // A key that does not parse becomes Guid.Empty and still goes to GetSingleEntry; a null result
    // then ends in Error_EntryNotFound.
    if (!Guid.TryParse(key, out oid)) {

     oid = Guid.Empty;

    }

    IOrgDataProvider provider = CurrentProvider;

    await Task.Run(() => {

     try {

      result.Data = provider.GetSingleEntry<IOrgDataProcess>(oid, _processFieldNames);

      // A null from the provider is the not-found case. Success is set only for a real entry, and
      // the early return skips the not-found error.
      if (result.Data != null) {

       result.Success = true;

       return;

      }

      result.Error = Resources.Error_EntryNotFound;

     }
     catch (Exception error) {

      _logger.Error(error, "FAILED ASYNC retrieving a single process with OID: {0}", key);

      result.Error = Resources.Error_ProviderFailed;

     }

    });

    // Relations load only after the entry was found, in a second task and with a narrower map than
    // _classRelations (addresses and contacts only). If they fail, the error is only logged and
    // Success stays true.
    if (result.Success && includeRelations) {

     Dictionary<string, string> relations = new Dictionary<string, string> {
      {"Adressen", "Name()"},
      {"Ansprechpartner", "NamePerson()"}
     };

     await Task.Run(() => {

      try {

       result.Relations = provider.GetCurrentRelationsResolved<IOrgDataProcess>(relations);

      }
      catch (Exception error) {

       _logger.Error(error, string.Format("FAILED getting the relations for process {0}!", oid));

      }

     });

    }

   }
   catch (Exception error) {

    _logger.Error(error, "Failed loading the process for id '{0}'!", key);

    result.Error = Resources.Processes_NoEntriesFound;

    result.Success = false;

   }

   return this.Json(result, JsonRequestBehavior.AllowGet);

  }

  [HttpGet]
  public async Task<ActionResult> GetList(string key, int count = -1, string index = null,
   bool includeRelations = false) {

   // An empty key is replaced by the same fixed OID string the mobile pages use, then the generic
   // GetList overload does the work.
   if (string.IsNullOrEmpty(key)) {

    key = "00000000-0000-0000-0000-000000000001";

   }

   IOrgDataProvider provider = CurrentProvider;

   return await GetList<IOrgDataProcess>(provider, _processListFieldNames, _classRelations, key, count, index, includeRelations);

  }

  /// <summary>
  /// Unlike ChangeIndex and GetList, this runs synchronously and its output is never cached.
  /// skipPages and count go straight to the provider.
  /// </summary>
  [HttpGet]
  [OutputCache(Duration = 0, NoStore = true, Location = System.Web.UI.OutputCacheLocation.None, VaryByParam = "*")]
  public ActionResult GetListByPosition(int skipPages, int count = -1, string oid = null,
   bool includeRelations = false) {

   _logger.Debug("==> AddressList");

   IAjaxQueryResult result = DependencyResolver.Current.GetService<IAjaxQueryResult>();

   try {

    result.Data = CurrentProvider.GetListByPosition<IOrgDataProcess>(skipPages, count, oid, _processListFieldNames);

    result.Relations = includeRelations
     ? CurrentProvider.GetCurrentRelationsResolved<IOrgDataProcess>(_classRelations)
     : null;

   }
   catch (Exception error) {

    _logger.Error(error, "Failed loading the address list!");

    result.Success = false;

    result.Error = Resources.Error_ServerFailed;

   }

   return this.Json(result, JsonRequestBehavior.AllowGet);

  }

  [HttpGet]
  public ActionResult GetListForShortcut(string key, int count, string index = null, bool includeRelations = false) {

   _logger.Debug("==> GetListForShortcut");

   IAjaxQueryResult result = DependencyResolver.Current.GetService<IAjaxQueryResult>();

   try {

    result.Data = CurrentProvider.GetListForShortcut<IOrgDataProcess>(key, count, index, _processListFieldNames);

    result.Relations = includeRelations
     ? CurrentProvider.GetCurrentRelationsResolved<IOrgDataProcess>(_classRelations)
     : null;

   }
   catch (Exception error) {

    _logger.Error(error, "Failed loading the address list!");

    result.Success = false;

    result.Error = Resources.Error_ServerFailed;

   }

   return this.Json(result, JsonRequestBehavior.AllowGet);

  }

  [HttpGet]
  public ActionResult GetListShortcuts(string index) {

   IAjaxQueryResult result = DependencyResolver.Current.GetService<IAjaxQueryResult>();

   try {

    result.Data = CurrentProvider.GetListShortcuts<IOrgDataProcess>(index);

   }
   catch (Exception error) {

    _logger.Error(error, "FAILED list shortcuts for processes with index {0}!", index);

    result.Success = false;

    result.Error = Resources.Error_ServerFailed;

   }

   return this.Json(result, JsonRequestBehavior.AllowGet);

  }

  public ActionResult GetNewRecord() {

   return this.GetNewRecord<IOrgDataProcess>(_processFieldNames);

  }

  public ActionResult GetRelations(string key) {

   IAjaxQueryResult result = DependencyResolver.Current.GetService<IAjaxQueryResult>();

   try {

    // A key that IsEmptyRequestGuid flags is replaced by null before the relations call.
    if (IsEmptyRequestGuid(key)) {

     key = null;

    }

    result.Relations = CurrentProvider.GetCurrentRelationsResolved<IOrgDataProcess>(_classRelations, key);

   }
   catch (Exception error) {

    _logger.Error(error, "FAILED retrieving relations!");

    result.Success = false;

    result.Error = Resources.Error_ServerFailed;

   }

   return this.Json(result, JsonRequestBehavior.AllowGet);

  }

  [HttpGet]
  public ActionResult Index() {

   return this.RedirectToAction("Vorgaenge", "Workspace");

  }

  [HttpGet]
  public ActionResult Indexes() {

   // Index data comes from the static SearchController.Indexes helper, which also adds the table
   // name and the first index as the active one.
   return this.Json(SearchController.Indexes<IOrgDataProcess>(), JsonRequestBehavior.AllowGet);

  }

  [HttpGet]
  public override ActionResult IsAlive() {

   return this.Json(new AjaxQueryResult(IsSessionAlive()), JsonRequestBehavior.AllowGet);

  }

  [HttpDelete]
  public ActionResult Delete(string key) {

   _logger.Debug("==> Delete with key={0}", key);

   try {

    Guid guid;

    // The key is only checked to be a Guid; the provider still receives the original string.
    if (!Guid.TryParse(key, out guid)) {

     _logger.Error("FAILED converting string '{0}' to a Guid!", key);

     return this.Json(new ControllerResult(false, Resources.Error_InvalidKey));

    }

    CurrentProvider.Delete<IOrgDataProcess>(key);

    return this.Json(new ControllerResult(true, Resources.Success_Deleting));

   }
   catch (AccessViolationException error) {

    // An AccessViolationException's message goes to the client as is and is not logged. Every
    // other failure gets the generic delete error.
    return this.Json(new ControllerResult(false, error.Message));

   }
   catch (Exception error) {

    _logger.Error(error, "FAILED deleting (Oid={0})!", key);

    return this.Json(new ControllerResult(false, Resources.Error_FailedDelete));

   }

  }

  [HttpPost]
  public ActionResult Save(JsonDataWrapper wrapper) {

   _logger.Debug("==> SaveAddress");

   // A null wrapper or an empty Data string is rejected before any service is resolved.
   if (wrapper == null || string.IsNullOrEmpty(wrapper.Data)) {

    return this.FormatControllerResult("Save Vorgang", Resources.Error_TitleFull, Resources.Error_NoDataFromClient);

   }

   try {

    // The resolved instance only picks the concrete type to deserialize into; the variable is then
    // replaced by the deserialized object.
    IOrgDataProcess model = DependencyResolver.Current.GetService<IOrgDataProcess>();

    // ISO dates are parsed to DateTime. Unknown members and null values in the client JSON are
    // skipped instead of failing or overwriting fields.
    JsonSerializer serializer = new JsonSerializer {
     DateFormatHandling = DateFormatHandling.IsoDateFormat,
     DateParseHandling = DateParseHandling.DateTime,
     MissingMemberHandling = MissingMemberHandling.Ignore,
     NullValueHandling = NullValueHandling.Ignore
    };

    using (JsonReader reader = new JsonTextReader(new StringReader(wrapper.Data))) {

     // The as cast yields null if the deserialized object is not an IOrgDataProcess.
     model = serializer.Deserialize(reader, model.GetType()) as IOrgDataProcess;

    }

    IDataOperationResult opResult = CurrentProvider.Save<IOrgDataProcess>(model);

    // The provider's success flag drives both Success and IsSuccess and picks between the saving
    // success and failure messages.
    return this.Json(new ControllerResult(opResult.Success) {
     Data = opResult.Result,
     Errors = opResult.Errors,
     IsSuccess = opResult.Success,
     Message = opResult.Success ? Resources.Success_Saving : Resources.Error_FailedSaving
    }, JsonRequestBehavior.AllowGet);

   }
   catch (Exception error) {

    return this.FormatControllerResult("Save Vorgang", Resources.Error_TitleFull, Resources.Error_FailedSaving, error);

   }

  }

  [HttpGet]
  [Authorize]
  [OutputCache(Duration = 0, NoStore = true, Location = System.Web.UI.OutputCacheLocation.None, VaryByParam = "*")]
  public ActionResult Search(string value, string index, string table, int count, bool byIndex) {

   _logger.Debug("Starting QuerySearchResult(table={0}, index={1}), value={2}", table, index, value);

   IAjaxQueryResult result = DependencyResolver.Current.GetService<IAjaxQueryResult>();

   try {

    // byIndex is inverted before it reaches the provider; table appears only in the log messages.
    result.Data = CurrentProvider.QuerySearchResult<IOrgDataProcess>(index, value, count, !byIndex, _processListFieldNames);

   }
   catch (Exception error) {

    _logger.Error(error, "FAILED QuerySearchResult(table={0}, index={1}), value={2}", table, index, value);

    result.Success = false;

    result.Error = error.Message;

   }

   return this.Json(result, JsonRequestBehavior.AllowGet);

  }

 }

}
