using System;
using System.Collections.Generic;
using System.Text;
using System.Threading.Tasks;
using System.Web;
using System.Web.Mvc;
using braraVio.Common.Cache;
using braraVio.Common.Diagnostics;
using braraVio.OrgDataFacade.Public;
using braraVio.OrgDataFacade.Public.Diagnostics;
using braraVio.OrgDataFacade.Public.Model;
using braraVio.Web.Configuration;
using braraVio.Web.Models;
using braraVio.Web.Properties;
using log4net;
using Newtonsoft.Json;

namespace braraVio.Web.ComponentModel
{
    /// <summary>
    /// The base of the site's controllers: the signed-in user's web session (kept in the cache
    /// under the user name by the login) and its data provider, and the JSON answers.
    /// </summary>
    public abstract class BraraVioWebController : Controller
    {
        /// <summary>
        /// The key that the clients send for "no record": no oid.
        /// </summary>
        public const string EmptyRequestKey = "00000000-0000-0000-0000-000000000001";

        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(BraraVioWebController));

        /// <summary>
        /// The data provider of the current user's web session.
        /// </summary>
        /// <exception cref="BraraVioDataException">There is no session or it holds no provider (expired).</exception>
        public static IOrgDataProvider CurrentProvider =>
            CurrentSession?.ProviderAdapter?.Provider ?? throw new BraraVioDataException("No data provider: the web session has expired or does not exist.");

        /// <summary>
        /// The current user's web session, or null.
        /// </summary>
        public static IBraraVioWebSession CurrentSession
        {
            get
            {
                var name = System.Web.HttpContext.Current?.User?.Identity?.Name;
                return string.IsNullOrEmpty(name) ? null : DependencyResolver.Current.GetService<IBraraVioCache>()?.Get<IBraraVioWebSession>(name);
            }
        }

        public abstract ActionResult IsAlive();

        protected bool IsSessionAlive()
        {
            try
            {
                return CurrentSession?.ProviderAdapter?.Provider != null;
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED checking the web session!");
                return false;
            }
        }

        protected static bool IsEmptyRequestGuid(string key) => string.IsNullOrEmpty(key) || key == EmptyRequestKey;

        protected WebConfigurationSectionHandler GetSection() => WebConfigurationSectionHandler.Instance;

        /// <summary>
        /// Sends the browser to the login page of its domain and provider (the LoginUrl cookie).
        /// </summary>
        protected void RedirectToLogin()
        {
            Response.Redirect(Request.Cookies["LoginUrl"]?.Value ?? "/", false);
        }

        /// <summary>
        /// A page of records from key on (in the named index, when one is named), with the
        /// relations of the current record when asked.
        /// </summary>
        protected async Task<ActionResult> GetList<T>(IOrgDataProvider provider, IEnumerable<string> fieldNames, IDictionary<string, string> relations,
                                                      string key, int count, string index, bool includeRelations) where T : class, IOrgDataIdentification
        {
            var result = DependencyResolver.Current.GetService<IAjaxQueryResult>();
            var oid = IsEmptyRequestGuid(key) ? null : key;
            await Task.Run(() =>
            {
                try
                {
                    result.Data = string.IsNullOrEmpty(index)
                        ? provider.GetList<T>(oid, count, fieldNames)
                        : provider.ChangeIndex<T>(index, oid, count, -1, fieldNames);
                    result.Relations = includeRelations ? provider.GetCurrentRelationsResolved<T>(relations) : null;
                }
                catch (Exception ex)
                {
                    _logger.Error(ex, "FAILED retrieving the list of {0}!", typeof(T).Name);
                    result.Error = Resources.Error_ProviderFailed;
                }
            });
            return Json(result, JsonRequestBehavior.AllowGet);
        }

        /// <summary>
        /// A new, empty record with the named fields.
        /// </summary>
        protected ActionResult GetNewRecord<T>(IEnumerable<string> fieldNames) where T : class
        {
            var result = new AjaxQueryResult(true);
            try
            {
                result.Data = CurrentProvider.GetNewRecord<T>(fieldNames);
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED creating a new record of {0}!", typeof(T).Name);
                result.Error = Resources.Error_ProviderFailed;
            }
            return Json(result, JsonRequestBehavior.AllowGet);
        }

        /// <summary>
        /// A failed operation's answer: the title and message for the user; the error is logged.
        /// </summary>
        protected ActionResult FormatControllerResult(string operation, string title, string message, Exception error = null)
        {
            if (error != null)
                _logger.Error(error, "FAILED: {0}!", operation);
            else
                _logger.Warn("FAILED: {0}: {1}", operation, message);
            return Json(new ControllerResult(false, title, message), JsonRequestBehavior.AllowGet);
        }

        /// <summary>
        /// The org data entities are made for Json.NET (their server handles are [JsonIgnore]d, a
        /// list names its System.Type), so the JSON answers are written by it.
        /// </summary>
        protected override JsonResult Json(object data, string contentType, Encoding contentEncoding, JsonRequestBehavior behavior) =>
            new JsonNetResult { Data = data, ContentType = contentType, ContentEncoding = contentEncoding, JsonRequestBehavior = behavior };

        private sealed class JsonNetResult : JsonResult
        {
            public override void ExecuteResult(ControllerContext context)
            {
                if (JsonRequestBehavior == JsonRequestBehavior.DenyGet && string.Equals(context.HttpContext.Request.HttpMethod, "GET", StringComparison.OrdinalIgnoreCase))
                    throw new InvalidOperationException("This request has been blocked because it answers a GET request with JSON; allow it with JsonRequestBehavior.AllowGet.");

                var response = context.HttpContext.Response;
                response.ContentType = string.IsNullOrEmpty(ContentType) ? "application/json" : ContentType;
                if (ContentEncoding != null)
                    response.ContentEncoding = ContentEncoding;
                if (Data != null)
                    response.Write(JsonConvert.SerializeObject(Data));
            }
        }
    }
}
