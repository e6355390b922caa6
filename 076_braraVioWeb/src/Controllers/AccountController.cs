using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Security.Principal;
using System.ServiceModel;
using System.Text;
using System.Web;
using System.Web.Helpers;
using System.Web.Mvc;
using System.Web.Routing;
using Autofac;
using log4net;
using braraVio.Common.Cache;
using braraVio.Common.Cache.Diagnostics;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Web.ComponentModel;
using braraVio.Web.Configuration;
using braraVio.Web.Data;
using braraVio.Web.Diagnostics;
using braraVio.Web.Models;
using braraVio.Web.Public;
using braraVio.Web.UserAgentService;
using System.Text.RegularExpressions;
using System.Web.Security;

namespace braraVio.Web.Controllers
{
	/// <summary>
	/// The account controller used for the provider based login.
	/// </summary>
	public class AccountController : BraraVioWebController
	{
		// ReSharper disable once InconsistentNaming
		/// <summary>
		/// The static logger instance.
		/// </summary>
		private static readonly ILog _logger = LogManager.GetLogger(typeof(AccountController));

		#region -- RESOURCES --

		/// <summary>
		/// Error view from a redirect
		/// </summary>
		/// <returns>The view result.</returns>
		[AllowAnonymous]
		public ActionResult Error(string key)
		{
			_logger.Warn("Redirecting to error page with key '{0}'!", key);
			return View();
		}

		/// <summary>
		/// A request to verify the user is logged on.
		/// </summary>
		/// <returns>The json result to verify the clientside session</returns>
		[HttpGet]
		public override ActionResult IsAlive()
		{
			return Json(new AjaxQueryResult(IsSessionAlive()), JsonRequestBehavior.AllowGet);
		}

		/// <summary>
		/// Login view action
		/// </summary>
		/// <param name="arg1">argument 1</param>
		/// <param name="arg2">argument 2</param>
		/// <returns>The view result.</returns>
		[AllowAnonymous]
		public ActionResult Login(string arg1, string arg2)
		{
			try
			{
				if (Request.Url == null)
				{
					throw new BraraVioWebException("Invalid resource", 400);
				}

				// DETECT if cookies are enabled
				if (!Request.Browser.Cookies)
				{
					// PASS query parameters for display only
					var queries = Request.Url.ParseQueryString();
					var values = queries.AllKeys.Where(query => !query.Equals("__RequestVerificationToken", StringComparison.InvariantCultureIgnoreCase)).ToDictionary(query => query, query => queries[query]);

					TraceLogin(arg1, arg2, null, "WarnNoCookies", false);
					return RedirectToAction("WarnNoCookies", new { returnUrl = Request.Url.AbsolutePath, returnArgs = values });
				}
				
				// FIRST look for marker file on the client side and then check if the device caps are know
				if (!Request.IsKnownDevice())
				{
					string queryCode = null;
					var queryCache = Request.QueryDictionary();
					if (queryCache.ContainsKey(BraraVioWebTags.braraVioQuery.ToString()))
					{
						queryCode = queryCache[BraraVioWebTags.braraVioQuery.ToString()];
					}

					// BUILD encoded forward query
					if (queryCode == null)
					{
						queryCode = arg1;
						if (!string.IsNullOrEmpty(arg2))
						{
							queryCode = queryCode + "/" + arg2;
						}
						queryCode = Convert.ToBase64String(Request.ContentEncoding.GetBytes(queryCode));
					}

					TraceLogin(arg1, arg2, null, "DeviceCaps", true);
					return RedirectToAction("DeviceCaps", new {returnUrl = "?" + queryCode});
				}

				var model = new UserLogonModel();
				if (string.IsNullOrEmpty(arg1))
				{
					ModelState.AddModelError("", ResourceHelpers.GetResourceByReason("ResourceNotFound"));
					return View("Login", model);
				}

				// no db/provider available -> default to LOCAL provider
				if (string.IsNullOrEmpty(arg2))
				{
					model.Domain = "local";
					model.SelectedProvider = arg1;
				}
				else
				{
					model.Domain = arg1;
					model.SelectedProvider = arg2;
				}

				model.IsPortalMode = false;
				model.Service = string.Format("{0}/{1}", model.Domain, model.SelectedProvider);

				var pool = DependencyResolver.Current.GetService<IProviderPool>();
				if (!pool.ContainsDomain(model.Domain))
				{
					TraceLogin(arg1, arg2, null, "Invalid domain", false);
					ModelState.AddModelError("", ResourceHelpers.GetResourceByReason(WebSessionState.SessionExpired));
					return View("Login", model);
				}

				var arguments = Request.QueryDictionary();
				if (arguments.ContainsKey("reason"))
				{
					ModelState.AddModelError("", ResourceHelpers.GetResourceByReason(arguments["reason"]));
				}

				Response.Cookies.Add(new HttpCookie(BraraVioWebTags.braraVioDomain.ToString(), model.Domain) { Expires = DateTime.Now.AddMinutes(30), Path = "/" });
				Response.Cookies.Add(new HttpCookie(BraraVioWebTags.braraVioProvider.ToString(), model.SelectedProvider) { Expires = DateTime.Now.AddMinutes(30), Path = "/" });

				TraceLogin(arg1, arg2, null, "Login", ModelState.Count == 0);
				return View("Login", model);
			}
			catch (HttpException httpex)
			{
				TraceLogin(arg1, arg2, null, httpex.GetHttpCode().ToString(), false);

				Response.RedirectToRoute("Error", new RouteValueDictionary { { "error", httpex.GetHttpCode() } });
				Response.End();
				return null;
			}
			catch (Exception ex)
			{
				TraceLogin(arg1, arg2, null, ex.GetType().Name, false);

				_logger.Error(ex);
				throw;
			}
		}

		/// <summary>
		/// Login POST action
		/// </summary>
		/// <param name="model">The UserLogonModel.</param>
		/// <returns>Action Result</returns>
		[HttpPost]
		[AllowAnonymous]
		public ActionResult Login(UserLogonModel model)
		{
			_logger.Debug("Starting login for a user.");

			// CHECK model state for login screen
			if (!ModelState.IsValid)
			{
				TraceLogin(model.Domain, model.SelectedProvider, model.LoginName, "Model State", false);
				return View("Login", model);
			}

			// NO PROVIDER SELECTION ??
			if (string.IsNullOrEmpty(model.Domain) || string.IsNullOrEmpty(model.SelectedProvider))
			{
				TraceLogin(model.Domain, model.SelectedProvider, model.LoginName, "Invalid route", false);
				throw new HttpException(HttpWebCode.NotFound, "Invalid route");
			}

			try
			{
				// SELECT THE PROVIDER
				if(string.IsNullOrEmpty(model.SelectedProvider))
				{
					var rs = HttpContext.GetSection("braraVioWeb") as WebConfigurationSectionHandler;
					if (rs != null)
					{
						model.SelectedProvider = rs.OrgDataProviderInstances.DefaultProvider;
					}
				}
				
				if (string.IsNullOrEmpty(model.SelectedProvider))
				{
					TraceLogin(model.Domain, model.SelectedProvider, model.LoginName, "No provider selected", false);
					throw new BraraVioDataWebException("No provider selected");
				}

				// PASS Provider and Domain to IProviderPool in "Membership"
				HttpContext.Items.Add("domain", model.Domain);
				HttpContext.Items.Add("providername", model.SelectedProvider);
				var service = string.Format("/{0}/{1}", model.Domain, model.SelectedProvider);
				Response.Cookies.Add(new HttpCookie("LoginUrl", service){Path = "/"});
			
				// GET device caps
				var caps = GetDeviceCaps(Request);
				if (caps == null)
				{
					throw new HttpException(HttpWebCode.InternalServerError, "Could not retrieve browser capabilities!");
				}

				var license = WebConfigurationSectionHandler.Instance.ServiceType == "portal" ? "": caps.IsTouch || caps.IsTablet ? "OSMOBCL" : "OSWEBCL";
				HttpContext.Items.Add("license", license);

				var isValid = Membership.ValidateUser(model.LoginName, model.Password);

				// CHECK if credentials are valid
				if (!isValid)
				{
					// REDIRECT to login with the error code of the catched exception...
					var errorCode = HttpContext.Items.Contains("LogonErrorCode") ? (int)HttpContext.Items["LogonErrorCode"] : 1;
					var error = GetErrorMessage(errorCode);
					ModelState.AddModelError("", error);

					TraceLogin(model.Domain, model.SelectedProvider, model.LoginName, "Credentials", false);
					return View("Login", model);
				}

				// PASS user, test mode options
				Response.Cookies.Add(new HttpCookie(BraraVioWebTags.braraVioUser.ToString(), model.LoginName) { Path = "/" });
				Response.Cookies.Add(new HttpCookie("TestModePhone", model.IsTestPhone.ToString()) { Path = "/" });
				Response.Cookies.Add(new HttpCookie("TestModeTablet", model.IsTestTablet.ToString()) { Path = "/" });
				
				if (HttpContext.Items.Contains("TestModeTablet"))
				{
					HttpContext.Items["TestModeTablet"] = model.IsTestTablet;
				}
				else
				{
					HttpContext.Items.Add("TestModeTablet", model.IsTestTablet);
				}

				if (HttpContext.Items.Contains("TestModePhone"))
				{
					HttpContext.Items["TestModePhone"] = model.IsTestPhone;
				}
				else
				{
					HttpContext.Items.Add("TestModePhone", model.IsTestPhone);
				}

				// BUILD login redirect
				var query = Request.Url.ParseQueryString();
				var returnTo = query.Get("returnTo");
				if (string.IsNullOrEmpty(returnTo))
				{
					returnTo = "/Adressen";
				}

				var builder = new UriBuilder(Request.Url)
				{
					Path = Request.IsTouch() ? "mobile" : "workspace",
					Query = ""
				};
				builder.Path += returnTo;

				TraceLogin(model.Domain, model.SelectedProvider, model.LoginName, "OK", true);
				return Redirect(builder.ToString());
			}
			catch (HttpException httpex)
			{
				TraceLogin(model.Domain, model.SelectedProvider, model.LoginName, httpex.GetHttpCode().ToString(), false);

				_logger.Warn(httpex, "FAILED with HTTP excption {0}", httpex.GetHttpCode());

				return RedirectToAction("Error", "Account", new RouteValueDictionary { { "statusCode", httpex.GetHttpCode() } });
			}
			catch (CommunicationObjectAbortedException commex)
			{
				TraceLogin(model.Domain, model.SelectedProvider, model.LoginName, "Communication aborted", false);

				_logger.Warn(commex, "FAILED autheticating user '{0}': Communication object aborted!", model.LoginName);
				return RedirectToAction("Error", "Account", commex.GetType().Name);
			}
			catch (Exception ex)
			{
				TraceLogin(model.Domain, model.SelectedProvider, model.LoginName, ex.GetType().Name, false);

				_logger.Warn(ex, "FAILED autheticating user '{0}' due to an internal error!", model.LoginName);
				return RedirectToAction("Error", "Account");
			}
		}

		/// <summary>
		/// Retrieves the device capabilities from the current request by first
		/// checking the HTTP context items.
		/// If device capabilities were used use the cache otherwise
		/// from database.
		/// </summary>
		/// <param name="request">The current request context.</param>
		/// <returns>
		/// The IOrgDataDeviceCaps object from user agent or NULL if not found.
		/// </returns>
		public IOrgDataDeviceCaps GetDeviceCaps(HttpRequestBase request)
		{
			var caps = HttpContext.Items[BraraVioWebTags.braraVioAgentCaps] as IOrgDataDeviceCaps;
			if (caps != null)
			{
				return caps;
			}

			_logger.Debug("Stage-2 use cache");
			var cache = IoCConfig.Container.Resolve<IBraraVioCache>();
			if (cache == null)
			{
				_logger.Fatal("FAILED retrieving the cache!");
				throw new BraraVioWebException("FAILED retrieving the cache!", HttpWebCode.InternalServerError);
			}

			var agentCookie = request.Cookies[BraraVioWebTags.braraVioAgentCaps.ToString()];
			if (agentCookie != null)
			{
				caps = cache.Get<IOrgDataDeviceCaps>(agentCookie.Value);
				if (caps != null)
				{
					HttpContext.Items.Add(BraraVioWebTags.braraVioAgentCaps, caps);
					return caps;
				}
			}

			_logger.Debug("Stage-3 database");
			caps = GetDeviceCapsFromDatastore(request.UserAgent);
			if (caps == null)
			{
				return null;
			}
			
			_logger.Debug("found and save");

			// SAVE caps
			cache.Put(caps, caps.UniqueId.ToStringWithoutBraces());
			HttpContext.Items.Add(BraraVioWebTags.braraVioAgentCaps, caps);
			HttpContext.Response.Cookies.Add(new HttpCookie(BraraVioWebTags.braraVioAgentCaps.ToString(), caps.UniqueId.ToStringWithoutBraces())
			                                 	{
			                                 		Path = "/"
													});
			return caps;
		}

		/// <summary>
		/// Get device caps from datalayer.
		/// </summary>
		/// <param name="useragent">The user agent to be used to retrieve the device caps.</param>
		/// <returns>The IOrgDataDeviceCaps from datastore.</returns>
		private static IOrgDataDeviceCaps GetDeviceCapsFromDatastore(string useragent)
		{
			using (var context = DependencyResolver.Current.GetService<IOrgDataWebContext>())
			{
				var key = OrgDataDeviceCaps.GetHashCode(useragent); 
				return context.DeviceCaps.FirstOrDefault(p => p.UserAgentHash == key);
			}
		}

		/// <summary>
		/// The log off action
		/// </summary>
		/// <returns>The action result.</returns>
		public ActionResult LogOff()
		{
			// REMOVE FormsAuthentication cookies
			var userName = HttpContext.User.Identity.Name;
			try
			{
				FormsAuthentication.SignOut();
			}
			catch (Exception ex)
			{
				_logger.Error(ex, "FAILED in FormsAuthentication.SignOut()!");
			}

			// REMOVE user session from cache
			try
			{
				var cache = DependencyResolver.Current.GetService<IBraraVioCache>();
				if (cache == null)
				{
					throw new BraraVioCacheException("FAILED! Cache does not exist!");
				}

				var session = cache.Get<IBraraVioWebSession>(userName);
				if (session != null)
				{
					session.State = WebSessionState.LoggedOff;
					cache.RemoveByKey<IBraraVioWebSession>(userName);	
				}
			}
			catch (Exception ex)
			{
				_logger.Error(ex, "FAILED disposing the web session!");
			}

			RedirectToLogin();
			return null;
		}

		/// <summary>
		/// Get the view to list all the userdata providers to a db instance.
		/// </summary>
		/// <param name="domain">The database to list all userdata providers.</param>
		/// <param name="provider">The preselected userdata provider.</param>
		/// <returns>The logon view.</returns>
		[HttpGet]
		[AllowAnonymous]
		public ActionResult Select(string domain, string provider)
		{
			// GET WebConfigurationSectionHandler
			var rs = System.Web.Configuration.WebConfigurationManager.GetSection("braraVioWeb") as WebConfigurationSectionHandler;
			var serviceType = rs != null ? rs.ServiceType.ToLowerInvariant() : "local";
			var providers = new List<string>();

			if (serviceType == "local")
			{
				// SELECT all providers in this case the domain is the DataProvider name
				providers.AddRange(DependencyResolver.Current.GetService<IOrgDataWebContext>().OrgDbInstances.Select(p => p.Name).ToList());
				if (providers.Count == 0 && rs != null)
				{
					var instances = rs.OrgDataProviderInstances;
					if (instances != null && instances.Count > 0)
					{
						providers.AddRange(from ProviderInstance instance in instances select instance.Name);
					}
				}
				Response.Cookies.Add(new HttpCookie("domain", "local"){Path = "/"});
			}
			else
			{
				if (Request.Url == null)
				{
					throw new BraraVioWebException("Login FAILED!", 406);
				}

				if (string.IsNullOrEmpty(domain))
				{
					domain = Request.Url.Host;
				}

				// STORE domain name
				Response.Cookies.Add(new HttpCookie("domain", domain){Path = "/"});
			}

			var model = new UserLogonModel
				            {
					            Domain = serviceType == "local" ? "local" : domain,
					            Providers = providers.Count == 0 ? null : providers,
					            SelectedProvider = serviceType == "local" ? domain : provider
				            };

			// PROVIDE a default selection
			if(string.IsNullOrEmpty(model.SelectedProvider) && model.Providers != null)
			{
				model.SelectedProvider = model.Providers.FirstOrDefault();
			}

			return View("Login", model);
		}

		/// <summary>
		/// Get the view for detecting the user agent.
		/// </summary>
		/// <returns>The view result.</returns>
		[HttpGet]
		[AllowAnonymous]
		public ActionResult DetectUserAgent()
		{
			return View();
		}

		/// <summary>
		/// Stores the detected user agent data and continues with the login.
		/// </summary>
		/// <param name="model">The UserAgentModel</param>
		/// <returns>The redirect data result.</returns>
		[HttpPost]
		[AllowAnonymous]
		public ActionResult DetectUserAgent(UserAgentModel model)
		{
			var agentModel = IoCConfig.Container.Resolve<IUserAgentModel>();
			agentModel.CopyFrom(model);
			agentModel.UserAgent = Request.UserAgent;

			var tempKey = agentModel.TempId.ToStringWithoutBraces();
			var cache = IoCConfig.Container.Resolve<IBraraVioCache>();
			if (cache == null)
			{
				throw new BraraVioWebException("FAILED loading the web cache", HttpWebCode.InternalServerError);
			}

			cache.Put(agentModel, tempKey);
			Response.Cookies.Add(new HttpCookie(BraraVioWebTags.braraVioAgentCaps.ToString(), tempKey) { Path = "/" });

			return Redirect("/Account/Login/" + GetSection().OrgDataProviderInstances.DefaultProvider);
		}

		/// <summary>
		/// POST action to start the user login.
		/// </summary>
		/// <param name="model">The UserLogonModel.</param>
		/// <param name="returnUrl">The url to return after login if authentified.</param>
		/// <returns>The redirection to the selected provider or the view on failure.</returns>
		[HttpPost]
		[AllowAnonymous]
		public ActionResult Select(UserLogonModel model, string returnUrl)
		{
			return Login(model);
		}

		/// <summary>
		/// Informs the user about an invalid session.
		/// </summary>
		/// <returns>The redirection to the login view.</returns>
		[HttpGet]
		[AllowAnonymous]
		public ActionResult SessionFailed()
		{
			return View();
		}

		/// <summary>
		/// The action to analyze and/or save the device caps data.
		/// </summary>
		/// <param name="model">The model with device caps to save or analyze.</param>
		/// <returns>The result of the operation.</returns>
		public ActionResult DeviceCaps(DeviceCapsAnalyser model)
		{
			if (Request.Url == null)
			{
				throw new BraraVioWebException("Internal error", HttpWebCode.InternalServerError);
			}

			if (model == null)
			{
				model = new DeviceCapsAnalyser();
			}

			if (string.IsNullOrEmpty(model.UserAgent))
			{
				return View("DeviceCaps", model);
			}

			// CHECK query code from return url
			var queries = Request.QueryDictionary();
			if (!queries.ContainsKey(BraraVioWebTags.braraVioQuery.ToString()))
			{
				throw new BraraVioWebException("Invalid request", HttpWebCode.Forbidden);
			}

			// SAVE collected data
			if (string.IsNullOrEmpty(model.DeviceCaps))
			{
				throw new BraraVioWebException("Invalid device caps", 406);
			}

			var caps = SaveDeviceCaps(model);
			if (caps == null)
			{
				throw new BraraVioWebException("Failed saving the device caps", HttpWebCode.InternalServerError);
			}

			// SAVE new caps in cache + cookie
			var cache = IoCConfig.Container.Resolve<IBraraVioCache>();
			cache.Put(caps, caps.UniqueId.ToStringWithoutBraces());
			Response.Cookies.Add(new HttpCookie(BraraVioWebTags.braraVioAgentCaps.ToString(), caps.UniqueId.ToStringWithoutBraces()) { Path = "/" });

			// DECODE stored query arg
			var queryCode = Server.UrlDecode(queries[BraraVioWebTags.braraVioQuery.ToString()]);
			if (!string.IsNullOrEmpty(queryCode))
			{
				queryCode = Request.ContentEncoding.GetString(Convert.FromBase64String(queryCode));
			}
			var builder = new UriBuilder(Request.Url)
			{
				Path = queryCode ?? "",
				Query = ""
			};

			// REDIRECT to login page
			return Redirect(builder.Uri.ToString());
		}

		/// <summary>
		/// Warns the user that cookies are disabled.
		/// </summary>
		/// <param name="returnUrl">The url to return to.</param>
		/// <returns>The view result.</returns>
		public ActionResult WarnNoCookies(string returnUrl)
		{
			return View(new { ReturnArguments = returnUrl });
		}

		/// <summary>
		/// Gets the GridSplitter configuration settings.
		/// </summary>
		/// <param name="id">The Id of the GridSplitter.</param>
		/// <returns>GridSplitter configurations or an empty object value.</returns>
		[HttpPost]
		public ActionResult GetGridSplitter(string id)
		{
			_logger.Debug(id);
			string loadedFile = string.Equals(id, "Vorgaenge_Address_horizontal") ? "{'Id': 'Vorgaenge_Address_horizontal',workspace': 'Vorgaenge','orientation': 'horizontal','position': 114.5}" : "";
			return Json(loadedFile, JsonRequestBehavior.AllowGet);
		}

		/// <summary>
		/// Gets the GridSplitters for the specific workspace.
		/// </summary>
		/// <param name="workspace">The identifier of the workspace.</param>
		/// <returns>Returns all GridSplitter settings for a workspace.</returns>
		[HttpPost]
		public ActionResult GetGridSplitters(string workspace)
		{
			return null;
		}

		/// <summary>
		/// Save the GridSplitter configuration settings.
		/// </summary>
		/// <param name="wrapper">The settings to save.</param>
		/// <returns>The ajax result.</returns>
		[HttpPost]
		public ActionResult SaveGridSplitter(GridSplitterModel wrapper)
		{
			return Json(new ControllerResult(true, ""), JsonRequestBehavior.AllowGet);
		}

		private static string GetErrorMessage(int errorCode)
		{
			switch (errorCode)
			{
				case 10:
				case 11:
				case 4176:
					return Properties.Resources.Error_UnknownSource;
				case 4142:
					return Properties.Resources.OrgDataErrorCodes_ErrorNoModeSessions;
				case 4144:
					return Properties.Resources.braraVioWeb_IncorrectCredentials;
				case 4145:
					return Properties.Resources.braraVioWeb_IncorrectCredentials;
				case 4146:
					return Properties.Resources.braraVioWeb_IncorrectCredentials;
				case 4147:
					return Properties.Resources.OrgDataErrorCodes_ErrorInactiveUser;
				case 4149:
					return Properties.Resources.OrgDataErrorCodes_ErrorTooManyUsers;
				case 4152:
					return Properties.Resources.OrgDataErrorCodes_ErrorLicenseExpired;
				case 4153:
					return Properties.Resources.OrgDataErrorCodes_ErrorLicenseFeatureMissing;
				case 4157:
					return Properties.Resources.OrgDataErrorCodes_ErrorTooManyConcurrentUsers;
				case 4158:
					return Properties.Resources.OrgDataErrorCodes_ErrorNoConcurrentUsers;
				case 4160:
					return Properties.Resources.OrgDataErrorCodes_ErrorObjectNotFound;
				case 4161:
					return Properties.Resources.OrgDataErrorCodes_ErrorWrongSerialNumber;
				case 4162:
					return Properties.Resources.OrgDataErrorCodes_ErrorAddonLicenseMissing;
				case 4163:
					return Properties.Resources.OrgDataErrorCodes_ErrorTooManyPermanentUsers;
				case 8193:
					return Properties.Resources.OrgDataErrorCodes_ErrorNoMoreLeases;
				default:
					return Properties.Resources.Error_ServerFailed;
			}
		}

		/// <summary>
		/// Saves new device capabilities to the datastore.
		/// </summary>
		/// <param name="model">The model containing device capabilities.</param>
		/// <returns>The newly saved device caps object.</returns>
		private IOrgDataDeviceCaps SaveDeviceCaps(DeviceCapsAnalyser model)
		{
			var caps = IoCConfig.Container.Resolve<IOrgDataDeviceCaps>(new TypedParameter(typeof(string), model.DeviceCaps)) as OrgDataDeviceCaps;
			if (caps == null || string.IsNullOrEmpty(Request.UserAgent))
			{
				return null;
			}

			// TEST if IsTablet property is known
			try
			{
				using (var ctx = new UserAgentServiceContext())
				{
					var settings = GetSection().DeviceCapsSettings;
					var client = ctx.Open(settings.UserAgentServiceUrl);
					var token = client.Authenticate(settings.License, null);

					Guid guid;
					if (!string.IsNullOrEmpty(token) && Guid.TryParse(token, out guid) && !guid.IsEmptyGuid())
					{
						// ReSharper disable once InconsistentNaming
						var _caps = client.GetCapabilities(token, Request.UserAgent, new List<string> {"isTablet", "isMobileDevice"});
						if (_caps.Success == UserAgentServiceResult.Ok && _caps.Result.ContainsKey("isTablet"))
						{
							caps.IsTablet = Convert.ToBoolean(_caps.Result["isTablet"]);
							caps.IsPhone = Convert.ToBoolean(_caps.Result["isMobileDevice"]) && !caps.IsTablet;
						}
					}
					else
					{
						caps.IsTablet = false;
					}
				}
			}
			catch (Exception ex)
			{
				_logger.Error(ex, "FAILED getting device caps from the UserAgentService!");
				caps.IsTablet = false;
			}

			caps.UserAgent = Request.UserAgent;
			caps.UserAgentHash = OrgDataDeviceCaps.GetHashCode(Request.UserAgent);

			try
			{
				if (caps.UniqueId == Guid.Empty)
				{
					caps.UniqueId = Guid.NewGuid();
				}

				// FUZZY touch detection
				var regex = new Regex(".*touch.*", RegexOptions.IgnoreCase);
				if (regex.IsMatch(caps.UserAgent))
				{
					caps.IsTouch = true;
				}

				using (var ctx = DependencyResolver.Current.GetService<IOrgDataWebContext>())
				{
					var existing = ctx.DeviceCaps.FirstOrDefault(p => p.UserAgentHash == caps.UserAgentHash);
					if (existing == null)
					{
						ctx.DeviceCaps.Add(caps);
						ctx.SaveChanges();
					}
					else
					{
						caps = existing;
					}
				}

				return caps;
			}
			catch (Exception ex)
			{
				_logger.Error(ex, "FAILED saving device caps!");
				return null;
			}
		}

		/// <summary>
		/// Traces a login attempt.
		/// </summary>
		/// <param name="domain">The domain name of the login attempt.</param>
		/// <param name="service">The service of the login attempt.</param>
		/// <param name="user">The user attempting a login.</param>
		/// <param name="result">The result.</param>
		/// <param name="success">The operation success result.</param>
		private void TraceLogin(string domain, string service, string user, string result, bool success)
		{
			try
			{
				_logger.Debug(string.Format("{0} [domain={1} | service={2} | user={3} | result={4}]", success ? "SUCCESS" : "FAILED", domain, service, user, result));
			}
			catch (Exception ex)
			{
				_logger.Warn(ex, string.Format("FAILED tracing a login attempt for {0}/{1}", domain, service));
			}
		}

		#endregion
	}
}
