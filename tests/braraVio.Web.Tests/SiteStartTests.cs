/*
 * Runs a copy of the site in a separate process and talks to it over HTTP as a browser does.
 * HostedSite, shared by the class, copies the site's Mvc folder into the fixture's temporary
 * folder. It adds the test assembly and begin.aspx so that BeginSession can sign users in, and
 * points the device-caps setting at the test configuration's user-agent service URL. It then
 * starts WebHost.exe under mono on a free port. Each test uses its own HttpClient with its own
 * cookies: Begin signs a user in, while Browser stays anonymous and goes through PostDeviceCaps
 * before the login pages.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Sockets;
using System.Text.RegularExpressions;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Xml.Linq;
using braraVio.Web.Configuration;
using braraVio.Web.Properties;
using Newtonsoft.Json.Linq;
using Xunit;

/// <summary>
/// The C# site as a browser meets it: a copy of its folder (Mvc/: web.config, views, App_Data, bin) served by the
/// xsp4 stand-in (stubs/WebHost) on a free port of 127.0.0.1, asking the user-agent service of the Site fixture.
/// </summary>
[Collection("site")]
public sealed class SiteStartTests : IClassFixture<SiteStartTests.HostedSite>
{
    // Mono's 2009 browscap.ini grants cookies to old user agents only.
    private const string Firefox = "Mozilla/5.0 (X11; U; Linux x86_64; de-DE; rv:1.9.1) Gecko/20090624 Firefox/3.5";

    /// <summary>
    /// The hosted site is shared by every test of this class.
    /// </summary>
    private readonly HostedSite _site;

    public SiteStartTests(HostedSite site)
    {
        _site = site;
    }

    [Fact]
    public void Addresses_AreListedAndReadOnEveryCall()
    {
        // Each test signs in its own user name, so their sessions stay apart.
        var browser = _site.Begin("host");
        // Five rounds on one browser cookie: every request of the same session must give the same
        // answers.
        for (var call = 0; call < 5; call++)
        {
            var list = JObject.Parse(Get(browser, "Address/GetList?count=2"));
            var entry = JObject.Parse(Get(browser, "Address/GetEntry?key=5a0b1c2d-3e4f-4071-8293-a4b5c6d7e8f1"));
            Assert.Equal(new[] { "Schulz", "Huber" }, list["Data"]["List"].Select(a => (string)a["Name"]));
            Assert.Equal(("Schulz", "Berlin"), ((string)entry["Data"]["Name"], (string)entry["Data"]["Ort"]));
        }
    }

    [Fact]
    public void IsAlive_AnswersTheBrowsersGet()
    {
        // A plain GET, which IsAlive must answer with JSON.
        Assert.True((bool)JObject.Parse(Get(_site.Begin("alive"), "Account/IsAlive"))["Success"]);
    }

    [Fact]
    public void TheProviderChoice_LeadsToTheLoginOfTheChosenProvider()
    {
        var browser = _site.Browser();
        // The caps are posted first; their cookie stays in this browser's container for the pages
        // after.
        PostDeviceCaps(browser);

        var page = Get(browser, "Account/Select?domain=crm");
        // The select page must preselect the requested provider.
        Assert.Contains("<option selected=\"selected\">crm</option>", page);
        // The right password still meets the licence error, because crm lacks the licence feature.
        var answer = Submit(browser, page, ("SelectedProvider", "crm"), ("LoginName", "ADMIN"), ("Password", "secret"));

        Assert.Contains(HttpUtility.HtmlEncode(Resources.OrgDataErrorCodes_ErrorLicenseFeatureMissing), answer);
    }

    [Fact]
    public void TheDetectedUserAgent_LeadsToTheLoginOfTheSitesDataSource()
    {
        var browser = _site.Browser();
        PostDeviceCaps(browser);

        // Redirects are not followed, so the Location header is read and requested by hand.
        var detected = browser.PostAsync("Account/DetectUserAgent", new FormUrlEncodedContent(new Dictionary<string, string> { { "UserAgent", Firefox } })).Result;
        // A relative location is resolved against the browser's BaseAddress.
        var login = Get(browser, detected.Headers.Location.OriginalString);
        Assert.Contains("<h1>local/crm</h1>", login);
        var answer = Submit(browser, login, ("LoginName", "ADMIN"), ("Password", "secret"));

        Assert.Contains(HttpUtility.HtmlEncode(Resources.OrgDataErrorCodes_ErrorLicenseFeatureMissing), answer);
    }

    [Fact]
    public void TheSessionFailedPage_IsShownOnTheBrowsersGet()
    {
        // Requested without sign-in.
        Assert.Contains("Die Sitzung ist ungültig", Get(_site.Browser(), "Account/SessionFailed"));
    }

    private static string Get(HttpClient browser, string url)
    {
        // The calls block on .Result, since these tests are synchronous.
        var response = browser.GetAsync(url).Result;
        var body = response.Content.ReadAsStringAsync().Result;
        // The message carries the url, the status and the body, so a failure shows the site's
        // error page.
        Assert.True(response.StatusCode == HttpStatusCode.OK, url + ": " + response.StatusCode + " " + body);
        return body;
    }

    /// <summary>
    /// The browser's capabilities as the device caps page's script posts them (kept for its agent).
    /// </summary>
    private static void PostDeviceCaps(HttpClient browser)
    {
        // A desktop Firefox posts touch as false.
        var caps = new Dictionary<string, string> { { "UserAgent", Firefox }, { "DeviceCaps", "{\"touch\":false,\"canvas\":true}" } };
        var query = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes("local/crm"));
        // 302 Found is expected because the client does not follow redirects.
        Assert.Equal(HttpStatusCode.Found, browser.PostAsync("Account/DeviceCaps?braraVioQuery=" + query, new FormUrlEncodedContent(caps)).Result.StatusCode);
    }

    /// <summary>
    /// Posts the page's form with its hidden fields and the fields that the user fills in.
    /// </summary>
    private static string Submit(HttpClient browser, string page, params (string Name, string Value)[] fields)
    {
        // Only hidden inputs whose attributes come in the order name, type, value are matched;
        // values are HTML-decoded because the page encodes them.
        var form = Regex.Matches(page, "<input [^>]*name=\"([^\"]+)\" type=\"hidden\" value=\"([^\"]*)\"").Cast<Match>()
                        .ToDictionary(m => m.Groups[1].Value, m => HttpUtility.HtmlDecode(m.Groups[2].Value));
        // Fields filled in by the user override hidden fields of the same name.
        foreach (var field in fields)
            form[field.Name] = field.Value;
        // The first form's action is taken and HTML-decoded, because an ampersand in its query
        // appears encoded in the page.
        var action = HttpUtility.HtmlDecode(Regex.Match(page, "<form action=\"([^\"]+)\"").Groups[1].Value);
        // The body is returned whatever the status, so an error page can be checked as well.
        return browser.PostAsync(action, new FormUrlEncodedContent(form)).Result.Content.ReadAsStringAsync().Result;
    }

    public sealed class HostedSite : IDisposable
    {
        private readonly Process _host;
        private readonly int _port;

        public HostedSite()
        {
            // Walks up from the test's output folder until it finds the folder that holds
            // braraVio.sln.
            var repo = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(repo, "braraVio.sln")))
                repo = Path.GetDirectoryName(repo.TrimEnd(Path.DirectorySeparatorChar));
            var root = Path.Combine(Site.Dir, "site");
            CopyFolder(Path.Combine(repo, "076_braraVioWeb", "src", "Mvc"), root);
            // begin.aspx's page and Site, on which it rests, come from the test assembly.
            foreach (var name in new[] { "braraVio.Web.Tests.dll", "xunit.assert.dll", "xunit.core.dll", "xunit.abstractions.dll" })
                File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name), Path.Combine(root, "bin", name), true);
            // The page inherits BeginSession, found in the test assembly copied into bin.
            File.WriteAllText(Path.Combine(root, "begin.aspx"), "<%@ Page Language=\"C#\" Inherits=\"BeginSession\" %>");
            var config = XDocument.Load(Path.Combine(root, "web.config"));
            // The hosted copy asks the same user-agent service as the in-process site.
            config.Descendants("devicecaps").Single().SetAttributeValue("userAgentServiceUrl", WebConfigurationSectionHandler.Instance.DeviceCapsSettings.UserAgentServiceUrl);
            config.Save(Path.Combine(root, "web.config"));

            // Binding port 0 lets the system pick a free port, which is stopped again so the host
            // can bind it.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            _port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            var info = new ProcessStartInfo("mono", $"\"{Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WebHost.exe")}\" --root \"{root}\" --port {_port}")
            {
                UseShellExecute = false,
                RedirectStandardOutput = true,
                RedirectStandardError = true
            };
            // MONO_IOMAP=all has Mono ignore differences of case and path separator in file names.
            info.EnvironmentVariables["MONO_IOMAP"] = "all";
            _host = Process.Start(info);
            // Reading the redirected output keeps its pipes from filling up and stalling the host.
            _host.BeginOutputReadLine();
            _host.BeginErrorReadLine();
            // Polls every 100 ms; after 200 failed attempts, about 20 seconds, the filter no
            // longer catches and the SocketException leaves the constructor.
            for (var attempt = 0; ; attempt++)
            {
                try
                {
                    // The first connection that succeeds ends the loop.
                    using (new TcpClient("127.0.0.1", _port))
                        break;
                }
                catch (SocketException) when (attempt < 200)
                {
                    System.Threading.Thread.Sleep(100);
                }
            }
        }

        /// <summary>
        /// A browser of its own (cookies, no redirects followed).
        /// </summary>
        public HttpClient Browser()
        {
            var handler = new HttpClientHandler { CookieContainer = new CookieContainer(), AllowAutoRedirect = false };
            // Requests go to the chosen port on loopback and may take up to three minutes.
            var browser = new HttpClient(handler) { BaseAddress = new Uri($"http://127.0.0.1:{_port}/"), Timeout = TimeSpan.FromMinutes(3) };
            browser.DefaultRequestHeaders.UserAgent.ParseAdd(Firefox);
            return browser;
        }

        /// <summary>
        /// A browser whose user is signed in behind the licence check (begin.aspx).
        /// </summary>
        public HttpClient Begin(string user)
        {
            var browser = Browser();
            // begin.aspx answers "begun" once the user is signed in.
            Assert.Equal("begun", Get(browser, "begin.aspx?user=" + user));
            return browser;
        }

        public void Dispose()
        {
            // Killed and waited for, so the process has ended when Dispose returns.
            _host.Kill();
            _host.WaitForExit();
        }

        private static void CopyFolder(string source, string target)
        {
            // A recursive copy into a new folder; File.Copy does not overwrite.
            Directory.CreateDirectory(target);
            foreach (var file in Directory.GetFiles(source))
                File.Copy(file, Path.Combine(target, Path.GetFileName(file)));
            foreach (var folder in Directory.GetDirectories(source))
                CopyFolder(folder, Path.Combine(target, Path.GetFileName(folder)));
        }
    }
}

/// <summary>
/// begin.aspx of the hosted copy: signs the user of the query in as Site does (behind the licence check), on
/// this request, with the forms authentication cookie of a login.
/// </summary>
public class BeginSession : Page
{
    protected override void OnLoad(EventArgs e)
    {
        base.OnLoad(e);
        // SignInBehindTheLicenceCheck replaces HttpContext.Current with a new request, so the
        // page's own context is kept here and restored below.
        var request = HttpContext.Current;
        var user = Request.QueryString["user"];
        global::Site.SignInBehindTheLicenceCheck(user);
        HttpContext.Current = request;
        // A non-persistent forms cookie, so the browser's later requests carry the user as after a
        // login.
        FormsAuthentication.SetAuthCookie(user, false);
        Response.Write("begun");
    }
}
