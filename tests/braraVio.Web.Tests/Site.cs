using System;
using System.Collections.Generic;
using System.IO;
using System.Security.Principal;
using System.ServiceModel;
using System.Text;
using System.Threading.Tasks;
using System.Web;
using System.Web.Hosting;
using System.Web.Mvc;
using System.Web.Routing;
using Autofac;
using braraVio.Common.Cache;
using braraVio.PortalConnector.Contracts.Model;
using braraVio.Web;
using braraVio.Web.ComponentModel;
using braraVio.Web.Data;
using braraVio.Web.Provider;
using braraVio.Web.Public;
using Moq;
using Newtonsoft.Json.Linq;
using UserAgentService;
using Xunit;

/// <summary>
/// The C# site started once for the tests as its Global.asax starts it (log, container, routes,
/// provider pool), on a copy of crm.odb registered in the site database (Effort, app.config), with
/// the user-agent service stand-in on 127.0.0.1:18077.
/// </summary>
public sealed class Site : IDisposable
{
    public const string AccountKey = "4a1d1f7e-0c55-4d3b-9b1c-6f0e2f4b8a11";

    private readonly ServiceHost _userAgentService;

    public Site()
    {
        // Mono's System.Web reads the settings of a site while a request (HttpContext.Current) is
        // under way: the test folder is the site's folder (.appPath, .appVPath; its web.config is
        // app.config), hosted as xsp4 marks it (Mono's ApplicationHost key).
        AppDomain.CurrentDomain.SetData(".appPath", AppDomain.CurrentDomain.BaseDirectory);
        AppDomain.CurrentDomain.SetData(".appVPath", "/");
        AppDomain.CurrentDomain.SetData(".:!MonoAspNetHostedApp!:.", "yes");
        Directory.CreateDirectory(Dir);
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "crm.odb"), DbFile);
        using (var context = new OrgDataWebContext("OrgDataWebContext"))
        {
            context.OrgDbInstances.Add(new OrgDbInstance { Name = "crm", OdbPath = DbFile, ServerVersion = "7", Oid = Guid.NewGuid() });
            context.SaveChanges();
        }

        new Application().Start();

        _userAgentService = UserAgentServiceStandIn.Open(new Uri("http://127.0.0.1:18077/UserAgentService"), AccountKey, Path.Combine(Dir, "useragent.log"));
    }

    public static string Dir { get; } = Path.Combine(Path.GetTempPath(), "braravioweb-" + Guid.NewGuid().ToString("N"));

    public static string DbFile => Path.Combine(Dir, "crm.odb");

    public static IBraraVioCache Cache => IoCConfig.Container.Resolve<IBraraVioCache>();

    public void Dispose()
    {
        _userAgentService.Close();
        Directory.Delete(Dir, true);
    }

    /// <summary>
    /// A new request of the user (none: anonymous) as HttpContext.Current.
    /// </summary>
    public static void NewRequest(string user = null)
    {
        HttpContext.Current = new HttpContext(new Request());
        if (user != null)
            HttpContext.Current.User = new GenericPrincipal(new GenericIdentity(user), new string[0]);
    }

    /// <summary>
    /// A controller of the site's container, on the current request; Request and Response as a
    /// browser's (url, user agent, method), their cookies and items those of HttpContext.Current.
    /// </summary>
    public static T Controller<T>(string url = "http://localhost/", string userAgent = null, string method = "POST") where T : Controller
    {
        var current = HttpContext.Current;
        var uri = new Uri(url);
        var http = new Mock<HttpContextBase>();
        var request = new Mock<HttpRequestBase>();
        request.Setup(r => r.Url).Returns(uri);
        request.Setup(r => r.QueryString).Returns(HttpUtility.ParseQueryString(uri.Query));
        request.Setup(r => r.UserAgent).Returns(userAgent);
        request.Setup(r => r.HttpMethod).Returns(method);
        request.Setup(r => r.ContentEncoding).Returns(Encoding.UTF8);
        request.Setup(r => r.Cookies).Returns(current.Request.Cookies);
        request.Setup(r => r.RequestContext).Returns(() => new RequestContext(http.Object, new RouteData()));
        var response = new Mock<HttpResponseBase>();
        response.Setup(r => r.Cookies).Returns(current.Response.Cookies);
        var server = new Mock<HttpServerUtilityBase>();
        server.Setup(s => s.UrlDecode(It.IsAny<string>())).Returns<string>(HttpUtility.UrlDecode);
        http.Setup(h => h.Items).Returns(current.Items);
        http.Setup(h => h.User).Returns(() => current.User);
        http.Setup(h => h.Request).Returns(request.Object);
        http.Setup(h => h.Response).Returns(response.Object);
        http.Setup(h => h.Server).Returns(server.Object);

        var controller = DependencyResolver.Current.GetService<T>();
        controller.ControllerContext = new ControllerContext(http.Object, new RouteData(), controller);
        return controller;
    }

    /// <summary>
    /// The JSON that the result writes to the browser.
    /// </summary>
    public static JObject Json(ActionResult result, string method = "GET")
    {
        var body = new StringBuilder();
        var response = new Mock<HttpResponseBase>();
        response.Setup(r => r.Write(It.IsAny<string>())).Callback<string>(s => body.Append(s));
        var http = new Mock<HttpContextBase>();
        http.Setup(h => h.Request.HttpMethod).Returns(method);
        http.Setup(h => h.Response).Returns(response.Object);
        result.ExecuteResult(new ControllerContext(http.Object, new RouteData(), new Mock<ControllerBase>().Object));
        return JObject.Parse(body.ToString());
    }

    /// <summary>
    /// The JSON of an asynchronous action, called on the request (which an await leaves behind).
    /// </summary>
    public static async Task<JObject> Json(HttpContext request, Func<Task<ActionResult>> action)
    {
        HttpContext.Current = request;
        return Json(await action());
    }

    /// <summary>
    /// Signs the user in as the login does, but opens the database without a licence type: the
    /// tests of the data begin behind the licence check.
    /// </summary>
    public static IProviderAdapter SignInBehindTheLicenceCheck(string user, string provider = "crm")
    {
        NewRequest(user);
        var domain = (ProviderPoolItem)DependencyResolver.Current.GetService<IProviderPool>().Get("local");
        var session = WebApiApplication.Scope.Resolve<IBraraVioWebSession>();
        session.Username = user;
        session.DomainInstance = domain;
        var adapter = domain.GetAdapter(session, provider);
        Assert.True(adapter.Provider.TryOpen("ADMIN", "secret"));
        Cache.Put(session, user);
        return adapter;
    }

    /// <summary>
    /// A request to the test folder as the site (its web.config is app.config).
    /// </summary>
    private sealed class Request : SimpleWorkerRequest
    {
        public Request()
            : base("/", AppDomain.CurrentDomain.BaseDirectory, "", "", new StringWriter())
        {
        }

        public override string MapPath(string path) => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, path.TrimStart('/'));
    }

    private sealed class Application : WebApiApplication
    {
        public void Start() => Application_Start();
    }
}

[CollectionDefinition("site")]
public sealed class SiteCollection : ICollectionFixture<Site>
{
}
