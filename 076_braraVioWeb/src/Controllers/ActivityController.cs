/*
 * Serves activity records as JSON to a web client, handing every read, search, save and delete to
 * the provider behind CurrentProvider. The two field-name arrays decide which columns are loaded:
 * the short one for list and search views, and the full one for single entries and new records.
 * _classRelations maps related tables to expressions that are passed to
 * GetCurrentRelationsResolved whenever a caller asks for relations. Failures are logged, then
 * either returned as failure JSON or rethrown to the MVC pipeline, depending on the action.
 */
namespace braraVio.Web.Controllers
{
  #region Usings

  using System;
  using System.Collections.Generic;
  using System.Linq;
  using System.Threading.Tasks;
  using System.Web.Mvc;

  using Autofac;

  using braraVio.Common.Extensions;
  using braraVio.Web.ComponentModel; 

  using log4net;

  using braraVio.Common.Diagnostics;
  using braraVio.OrgDataFacade.Public;
  using braraVio.OrgDataFacade.Public.ComponentModel;
  using braraVio.OrgDataFacade.Public.Model;
  using braraVio.Web.Models;

  using Newtonsoft.Json;
  using IContainer = Autofac.IContainer;
  using braraVio.Web.Diagnostics;


  #endregion

  [Authorize]
  public class ActivityController : BraraVioWebController, IBraraVioDataController
  {
    #region Fields

    private const long _documentAsyncThreshold = 102400L;

    private static readonly ILog _logger = LogManager.GetLogger(typeof(ContactController));

    /// <summary>
    /// Columns requested by the list-style actions (ChangeIndex, GetList, GetListByPosition,
    /// GetListForShortcut, Search); a subset of _activityFieldNames without Documents, Memo and the
    /// technical sender and recipient fields.
    /// </summary>
    private static readonly string[] _activityListFieldNames = { 
                                                                 "Betreff"
                                                                 , "Datum"
                                                                 , "Verantwortlich"
                                                                 , "Typ"
                                                                 , "Absender"
                                                                 , "Empfaenger"
                                                                 , "Eingang"
                                                                 , "Erledigt"
                                                               };

    /// <summary>
    /// Full column set used by GetEntry and GetNewRecord, and returned by GetFieldnamesFor when T
    /// is exactly IOrgDataActivity.
    /// </summary>
    private static readonly string[] _activityFieldNames = {
                                                             "Documents"
                                                             , "Betreff"
                                                             , "Datum"
                                                             , "Verantwortlich"
                                                             , "Typ"
                                                             , "Absender"
                                                             , "Empfaenger"
                                                             , "Eingang"
                                                             , "Erledigt"
                                                             , "VorAlarm"
                                                             , "Prioritaet"
                                                             , "Memo"
                                                             , "AbsenderTechnisch"
                                                             , "EmpfaengerTechnisch"
                                                             , "Referenz"
                                                             , "DatumBis"
                                                           };

    /// <summary>
    /// Keys are related table names and values are expression strings handed to
    /// GetCurrentRelationsResolved; ChangeIndex, GetList, GetListByPosition, GetListForShortcut and
    /// GetRelations all share this instance.
    /// </summary>
    private static readonly IDictionary<string, string> _classRelations = new Dictionary<string, string>
                                                                          {
                                                                            { "Adressen", "Name()" }
                                                                            , { "Ansprechpartner", "NamePerson()" }
                                                                            , { "Vorgaenge", "Vorgaenge->Betreff" }
                                                                          };

    #endregion

    #region Methods

    /// <summary>
    /// The type test is an exact match, so a type that merely implements IOrgDataActivity does not
    /// get the fixed list and falls through to reflection; a type with properties Name and City
    /// would yield those two names.
    /// </summary>
    public static IEnumerable<string> GetFieldnamesFor<T>() where T : IOrgDataIdentification
    {
      if (typeof(IOrgDataActivity) == typeof(T))
      {
        return _activityFieldNames;
      }
      return typeof(T).GetPropertiesHierarchy().Select(s => s.Name);
    }

    [HttpPost]
    public async Task<ActionResult> ChangeIndex(string index, string key, int count = -1, int limit = -1, bool includeRelations = false)
    {
      _logger.Debug("==> ChangeIndex(index={0}, key={1}, count={2})");
      // The result object comes from the MVC dependency resolver, so its concrete type depends on
      // the container registration.
      var result = DependencyResolver.Current.GetService<IAjaxQueryResult>();
      
      try
      {
        // CurrentProvider is read into a local before Task.Run, so the lambda works with the
        // instance obtained on the request thread instead of reading the property from a pool
        // thread.
        var provider = CurrentProvider;
        await Task.Run(() =>
        {
          // The inner try catches provider errors inside the task, so the outer catch only sees
          // failures in starting or awaiting the task; both paths set the same error text.
          try
          {
            // count and limit default to -1 when the client omits them and are passed through
            // unchanged.
            result.Data = provider.ChangeIndex<IOrgDataActivity>(index, key, count, limit, _activityListFieldNames);
            result.Relations = includeRelations ? provider.GetCurrentRelationsResolved<IOrgDataActivity>(_classRelations) : null;
            // The shortcuts are computed on the Betreff column, whatever index is being switched
            // to.
            result.Add("shortcuts", provider.GetListShortcuts<IOrgDataActivity>("Betreff"));
            // Reached only when data, relations and shortcuts all succeed; an exception in any of
            // them skips this line and sets Error instead.
            result.Success = true;
          }
          catch (System.Exception exc)
          {
            _logger.Error(exc, string.Format("FAILED async changing index to {0} on table Aktivitaeten!", index));
            result.Error = Properties.Resources.Error_ProviderFailed;
          }
        });
      }
      catch (System.Exception ex)
      {
        _logger.Error(ex, string.Format("Failed changing index to {0} on table Aktivitaeten!", index));
        result.Error = Properties.Resources.Error_ProviderFailed;
      }
      // The result is returned whether or not the work succeeded, with any failure carried in
      // Error.
      return Json(result,JsonRequestBehavior.AllowGet);
    }

    [HttpDelete]
    public ActionResult Delete(string key)
    {
      _logger.Debug("==> Delete with key={0}", key);
      try
      {
        Guid guid;
        // The key must parse as a Guid, but the provider then receives the original string, not
        // the parsed value.
        if (!Guid.TryParse(key, out guid))
        {
          _logger.Error("FAILED converting string '{0}' to a Guid!", key);
          return Json(new ControllerResult(false, Properties.Resources.Error_InvalidKey));
        }
        CurrentProvider.Delete<IOrgDataActivity>(key);
        return Json(new ControllerResult(true, Properties.Resources.Success_Deleting));
      }
      catch (AccessViolationException aex)
      {
        return Json(new ControllerResult(false, aex.Message));
      }
      catch (System.Exception ex)
      {
        _logger.Error(ex, "FAILED deleting (Oid={0})!", key);
        return Json(new ControllerResult(false, Properties.Resources.Error_FailedDelete));
      }
    }

    [HttpGet]
    public ActionResult Document(string key)
    {
      Guid guid;
      if (!Guid.TryParse(key, out guid))
      {
        // An invalid key throws instead of returning JSON, so the MVC pipeline handles the error.
        throw new Diagnostics.InvalidKeyException(key);
      }
      // Guid.Empty is passed as the first id and the parsed key as the second.
      var ret = CurrentProvider.GetDocument<IOrgDataActivity>(Guid.Empty, guid);
      // When the provider finds no document, the action returns null, which ASP.NET MVC turns into
      // an empty response.
      return ret != null ? File(ret.DocData, ret.Mime, ret.DownloadName) : null;
    }

    /// <summary>
    /// asynchronous download of a document
    /// </summary>
    [HttpGet]
    public async Task<ActionResult> DocumentByInfo(string key, long docSize)
    {
      try
      {
        Guid guid;
        if (!Guid.TryParse(key, out guid))
        {
          throw new Diagnostics.InvalidKeyException(key);
        }
        // Same lookup as Document; the surrounding catch logs any failure, including an invalid
        // key, and then rethrows it.
        var ret = CurrentProvider.GetDocument<IOrgDataActivity>(Guid.Empty, guid);
        return ret != null ? File(ret.DocData, ret.Mime, ret.DownloadName) : null;
      }
      catch (System.Exception ex)
      {
        _logger.Error(ex, "Failed async downloading the document for id '{0}'!", key);
        throw;
      }
    }

    [HttpGet]
    [OutputCache(Duration = 0, NoStore = true, VaryByParam = "*", Location = System.Web.UI.OutputCacheLocation.None)]
    public async Task<ActionResult> GetEntry(string key, bool includeRelations = false)
    {
      try
      {
        Guid oid;
        if (!Guid.TryParse(key, out oid))
        {
          throw new Diagnostics.InvalidKeyException(key);
        }
        var provider = CurrentProvider;
        // An empty activity is resolved up front, so a not-found response still carries an object
        // of the activity type in Data.
        var empty = DependencyResolver.Current.GetService<IOrgDataActivity>();
        // The full field set is loaded on a pool thread, using the provider captured on the
        // request thread.
        var act = await Task.Run(() => provider.GetSingleEntry<IOrgDataActivity>(oid, _activityFieldNames));
        if (act == null)
        {
          _logger.Warn("FAILED retrieving Activity with OID '{0}'", key);
          // A missing entry returns Success false with a fixed English message rather than a
          // resource string.
          return Json(new AjaxQueryResult(false) { Data = empty, Error = "Entry not found!" }, JsonRequestBehavior.AllowGet);
        }
        var result = new AjaxQueryResult(true) { Data = act };
        if (includeRelations)
        {
          // These relations are built locally, so changes to _classRelations do not reach this
          // action.
          var relations = new Dictionary<string, string>
                          {
                            { "Adressen", "Name()" }
                            , { "Ansprechpartner", "NamePerson()" }
                            , { "Vorgaenge", "Vorgaenge->Betreff" }
                          };
          var rel = await Task.Run(() => provider.GetCurrentRelationsResolved<IOrgDataActivity>(relations));
          // Here the relations go into the "relations" entry through Add, whereas the other
          // actions set the Relations property.
          result.Add("relations", rel);
        }
        return Json(result, JsonRequestBehavior.AllowGet);
      }
      catch (System.Exception ex)
      {
        _logger.Error(ex, "Failed loading the Activity for id '{0}'!", key);
        throw;
      }
    }

    /// <summary>
    /// retrieve the list of Activitites ((which is a part of Dokumente)
    /// </summary>
    [HttpGet]
    [OutputCache(Duration = 0, NoStore = true, VaryByParam = "*", Location = System.Web.UI.OutputCacheLocation.None)]
    public async Task<ActionResult> GetList(string key, int count = -1, string index = null, bool includeRelations = false)
    {
      // An empty or null key is replaced by this fixed GUID string; GetRelations maps the same
      // string back to null.
      if (string.IsNullOrEmpty(key))
      {
        key = "00000000-0000-0000-0000-000000000001";
      }
      var provider = CurrentProvider;
      // Delegates to the base controller's generic GetList with the list columns and the shared
      // relation map.
      return await base.GetList<IOrgDataActivity>(provider, _activityListFieldNames, _classRelations, key, count, index, includeRelations);
    }

    /// <summary>
    /// retrieve part of the current view of the activities
    /// </summary>
    [HttpGet]
    [OutputCache(Duration = 0, NoStore = true, VaryByParam = "*", Location = System.Web.UI.OutputCacheLocation.None)]
    public ActionResult GetListByPosition(int skipPages, int count = -1, string oid = null, bool includeRelations = false)
    {
      _logger.Debug("==> AddressList");
      try
      {
        var result = DependencyResolver.Current.GetService<IAjaxQueryResult>();
        // Runs synchronously. skipPages, count and the optional oid are passed straight to the
        // provider.
        result.Data = CurrentProvider.GetListByPosition<IOrgDataActivity>(skipPages, count, oid, _activityListFieldNames);
        result.Relations = includeRelations ? CurrentProvider.GetCurrentRelationsResolved<IOrgDataActivity>(_classRelations) : null;
        return Json(result, JsonRequestBehavior.AllowGet);
      }
      catch (System.Exception ex)
      {
        _logger.Error(ex, "Failed loading the activities list!");
        // A failure returns a bare unsuccessful result with no error text, so the client cannot
        // tell what went wrong.
        return Json(new AjaxQueryResult(false), JsonRequestBehavior.AllowGet);
      }
    }

    /// <summary>
    /// retrieve the list of Activitites ((which is a part of Dokumente)
    /// </summary>
    [HttpGet]
    public ActionResult GetListForShortcut(string key, int count, string index = null, bool includeRelations = false)
    {
      _logger.Debug("==> GetListForShortcut");
      try
      {
        var result = DependencyResolver.Current.GetService<IAjaxQueryResult>();
        // Unlike the other list actions, count has no default here, so the client must supply it.
        result.Data = CurrentProvider.GetListForShortcut<IOrgDataActivity>(key, count, index, _activityListFieldNames);
        result.Relations = includeRelations ? CurrentProvider.GetCurrentRelationsResolved<IOrgDataActivity>(_classRelations) : null;
        return Json(result, JsonRequestBehavior.AllowGet);
      }
      catch (System.Exception ex)
      {
        _logger.Error(ex, "Failed loading the activities list!");
        return Json(new AjaxQueryResult(false), JsonRequestBehavior.AllowGet);
      }
    }

    /// <summary>
    /// retrieve the list of available column shortcuts
    /// </summary>
    [HttpGet]
    [OutputCache(Duration = 0, NoStore = true, VaryByParam = "*", Location = System.Web.UI.OutputCacheLocation.None)]
    public ActionResult GetListShortcuts(string index)
    {
      _logger.Debug("==> ActivityShortcutList");
      try
      {
        var result = DependencyResolver.Current.GetService<IAjaxQueryResult>();
        // Shortcuts are computed for whatever column the client names, and any error is rethrown
        // instead of being returned as failure JSON.
        result.Data = CurrentProvider.GetListShortcuts<IOrgDataActivity>(index);
        return Json(result, JsonRequestBehavior.AllowGet);
      }
      catch (System.Exception ex)
      {
        _logger.Error(ex, "FAILED retrieving activity shortcuts for column '{0}'!", index);
        throw;
      }
    }

    /// <summary>
    /// Liefert einen neuen, leeren Datensatz vom Typ Aktivitaet
    /// </summary>
    public ActionResult GetNewRecord()
    {
      // Delegates to the base generic GetNewRecord with the full field set, so a new record
      // exposes the same columns as GetEntry.
      return GetNewRecord<IOrgDataActivity>(_activityFieldNames);
    }

    /// <summary>
    /// retrieve the list of relations maintained by the current provider
    /// </summary>
    public ActionResult GetRelations(string key)
    {
      try
      {
        // The fixed key that GetList substitutes for an empty key is passed to the provider as
        // null.
        if (key == "00000000-0000-0000-0000-000000000001")
        {
          key = null;
        }
        IEnumerable<IRelationsResult> rel = CurrentProvider.GetCurrentRelationsResolved<IOrgDataActivity>(_classRelations, key);
        return Json(new AjaxQueryResult(true) { Relations = rel }, JsonRequestBehavior.AllowGet);
      }
      catch (System.Exception ex)
      {
        _logger.Error(ex, "FAILED retrieving relations!");
        throw;
      }
    }

    /// <summary>
    /// standard action
    /// </summary>
    [HttpGet]
    public ActionResult Index()
    {
      // The default action redirects to Adressen on the Mobile controller.
      return RedirectToAction("Adressen", "Mobile");
    }

    /// <summary>
    /// retrieve the names of all available indexes
    /// </summary>
    [HttpGet]
    public ActionResult Indexes()
    {
      // Index names come from SearchController's static generic helper for the activity type.
      return Json(SearchController.Indexes<IOrgDataActivity>(), JsonRequestBehavior.AllowGet);
    }

    [HttpGet]
    public override ActionResult IsAlive()
    {
      _logger.Info("Testing IsAlive");
      // The session-alive flag becomes the Success value of the returned result.
      return Json(new AjaxQueryResult(IsSessionAlive()), JsonRequestBehavior.AllowGet);
    }

    [HttpPost]
    public ActionResult Save(JsonDataWrapper wrapper)
    {
      _logger.Debug("==> Save");
      // A missing or empty JSON payload returns a formatted error before any deserialization is
      // attempted.
      if (ModelState == null || string.IsNullOrEmpty(wrapper.Data))
      {
        var err = Properties.Resources.Error_NoDataFromClient;
        return FormatControllerResult("Save Aktivitaet", Properties.Resources.Error_TitleFull, err);
      }
      try
      {
        // The resolved instance is used only for its runtime type, so deserialization targets the
        // concrete class registered for IOrgDataActivity; the instance itself is then replaced.
        var p = DependencyResolver.Current.GetService<IOrgDataActivity>();
        // ISO dates are parsed as DateTime, unknown JSON members are ignored, and JSON nulls are
        // skipped, so those properties keep the defaults of the newly constructed object.
        var serializer = new JsonSerializer
                         {
                           DateFormatHandling = DateFormatHandling.IsoDateFormat,
                           DateParseHandling = DateParseHandling.DateTime,
                           MissingMemberHandling = MissingMemberHandling.Ignore,
                           NullValueHandling = NullValueHandling.Ignore
                         };
        using (var reader = new JsonTextReader(new System.IO.StringReader(wrapper.Data)))
        {
          p = serializer.Deserialize(reader, p.GetType()) as IOrgDataActivity;
        }
        IDataOperationResult ret = CurrentProvider.Save(p);
        var result = new ControllerResult();
        // When the provider returns nothing, only the failure message is set on the result.
        if (ret == null)
        {
          result.Message = Properties.Resources.Error_FailedSaving;
        }
        else
        {
          // Result data, errors and the success flag are copied from the provider result, and the
          // message is chosen from that flag.
          result.Data = ret.Result;
          result.Errors = ret.Errors;
          result.IsSuccess = ret.Success;
          result.Message = ret.Success ? Properties.Resources.Success_Saving : Properties.Resources.Error_FailedSaving;
        }
        return Json(result,JsonRequestBehavior.AllowGet);
      }
      catch (System.Exception ex)
      {
        // Any exception from deserializing or saving is passed with the error texts to
        // FormatControllerResult.
        return FormatControllerResult("Save Aktivitaet", Properties.Resources.Error_TitleFull, Properties.Resources.Error_FailedSaving, ex);
      }
    }

    [HttpGet]
    [Authorize]
    [OutputCache(Duration = 0, NoStore = true, VaryByParam = "*", Location = System.Web.UI.OutputCacheLocation.None)]
    public ActionResult Search(string value, string index, string table, int count, bool byIndex)
    {
      _logger.Debug("Starting QuerySearchResult(table={0}, index={1}), value={2}", table, index, value);
      var result = new AjaxQueryResult();
      try
      {
        // The negation of byIndex is what the provider receives, so byIndex=true passes false.
        // table is used only in the log messages.
        IListQueryResult<IOrgDataActivity> query = CurrentProvider.QuerySearchResult<IOrgDataActivity>(index, value, count, !byIndex, _activityListFieldNames);
        result.Data = query;
        // Success mirrors the query's own flag; exceptions are logged and rethrown instead of
        // being returned as failure JSON.
        result.Success = query.Success;
        return Json(result, JsonRequestBehavior.AllowGet);
      }
      catch (System.Exception ex)
      {
        _logger.Error(ex, "FAILED QuerySearchResult(table={0}, index={1}), value={2}", table, index, value);
        throw;
      }
    }

    #endregion
  }
}
