/*
 * Tests the account controller's login and device-caps actions on the shared site fixture. The
 * login test puts caps under a fresh key in the site cache and sends that key as the
 * braraVioAgentCaps cookie, so each login attempt finds caps for its browser. The device-caps test
 * posts an iPad's capabilities and follows them into the cookie, the cache and the site database.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.Mvc;
using braraVio.OrgDataFacade.Public.Diagnostics;
using braraVio.Web.ComponentModel;
using braraVio.Web.Controllers;
using braraVio.Web.Data;
using braraVio.Web.Models;
using braraVio.Web.Properties;
using Xunit;

[Collection("site")]
public sealed class AccountControllerTests
{
    [Fact]
    public void Login_IsRefusedForWantOfTheLicenceAndForAWrongPassword()
    {
        // A fresh Guid keeps this test's caps apart from those of other tests in the shared cache.
        var caps = new OrgDataDeviceCaps { UniqueId = Guid.NewGuid() };
        Site.Cache.Put<IOrgDataDeviceCaps>(caps, caps.UniqueId.ToString());

        (string Error, object Code, object License) Login(string password)
        {
            // Each attempt gets a new HttpContext, so the Items and cookies of the first login do
            // not reach the second.
            Site.NewRequest();
            HttpContext.Current.Request.Cookies.Add(new HttpCookie("braraVioAgentCaps", caps.UniqueId.ToString()));
            var view = (ViewResult)Site.Controller<AccountController>("http://localhost/Account/Login")
                                       .Login(new UserLogonModel { Domain = "local", SelectedProvider = "crm", LoginName = "ADMIN", Password = password });
            var items = HttpContext.Current.Items;
            // Single() fails the test unless exactly one error is recorded under the empty
            // model-state key.
            return (view.ViewData.ModelState[""].Errors.Single().ErrorMessage, items["LogonErrorCode"], items["license"]);
        }

        // Even the right password is refused, because the crm database lacks the OSWEBCL licence
        // feature; the code is cast to int and boxed to match what Items holds.
        Assert.Equal((Resources.OrgDataErrorCodes_ErrorLicenseFeatureMissing, (object)(int)OrgDataErrorCodes.ErrorLicenseFeatureMissing, (object)"OSWEBCL"), Login("secret"));
        Assert.Equal((Resources.braraVioWeb_IncorrectCredentials, (object)(int)OrgDataErrorCodes.ErrorWrongPassword, (object)"OSWEBCL"), Login("wrong"));
        // Neither refusal leaves a session cached under the login name.
        Assert.Null(Site.Cache.Get<braraVio.Web.ComponentModel.IBraraVioWebSession>("ADMIN"));
    }

    [Fact]
    public void DeviceCaps_AsksTheUserAgentServiceKeepsTheCapsAndReturnsToTheLogin()
    {
        const string iPad = "Mozilla/5.0 (iPad; CPU OS 12_2 like Mac OS X) AppleWebKit/605.1.15 (KHTML, like Gecko) Mobile/15E148";
        Site.NewRequest();
        // braraVioQuery carries "local/crm" in Base64, and the redirect is expected to lead back
        // to that path.
        var controller = Site.Controller<AccountController>("http://localhost/Account/DeviceCaps?braraVioQuery=" + Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes("local/crm")), iPad);

        var result = (RedirectResult)controller.DeviceCaps(new DeviceCapsAnalyser { UserAgent = iPad, DeviceCaps = "{\"touch\":true,\"canvas\":true}" });

        Assert.Equal("http://localhost/local/crm", result.Url);
        // The cookie value written on the response is the key of the caps in the cache.
        var key = HttpContext.Current.Response.Cookies["braraVioAgentCaps"].Value;
        var caps = (OrgDataDeviceCaps)Site.Cache.Get<IOrgDataDeviceCaps>(key);
        // A touch-capable iPad agent is expected to count as a tablet and not as a phone.
        Assert.Equal((true, true, false, iPad), (caps.IsTouch, caps.IsTablet, caps.IsPhone, caps.UserAgent));
        using (var context = new OrgDataWebContext("OrgDataWebContext"))
            Assert.Contains(context.DeviceCaps, p => p.UniqueId == caps.UniqueId);
    }
}
