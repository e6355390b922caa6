/*
 * Tests the JSON actions of the address, contact and insight controllers on the shared site, each
 * test signing in under its own user name behind the licence check. Asynchronous actions run
 * through Site.Json with the request captured after sign-in, because an await may leave
 * HttpContext.Current on another value. Before a synchronous call after an await, the test puts
 * that request back itself. A Save answer carries the new record's Oid, which the later reads and
 * deletes use.
 */
using System;
using System.Linq;
using System.Threading.Tasks;
using System.Web;
using braraVio.Web.Controllers;
using braraVio.Web.Models;
using braraVio.Web.Properties;
using Newtonsoft.Json.Linq;
using Xunit;

[Collection("site")]
public sealed class DataControllerTests
{
    /// <summary>
    /// Key of the Schulz address in crm.odb, read here and by the session test below.
    /// </summary>
    private const string Schulz = "5a0b1c2d-3e4f-4071-8293-a4b5c6d7e8f1";

    [Fact]
    public async Task Addresses_AreListedReadSavedAndDeletedAsJson()
    {
        Site.SignInBehindTheLicenceCheck("list");
        var request = HttpContext.Current;
        var addresses = Site.Controller<AddressController>();

        // With these arguments the asserts expect names in pieces of two: Albers and Huber first,
        // then Meier and Schulz after the key given to GetList, with shortcuts A, H, M and S.
        var page = await Site.Json(request, () => addresses.ChangeIndex("Name", null, 2));
        var next = await Site.Json(request, () => addresses.GetList("5a0b1c2d-3e4f-4071-8293-a4b5c6d7e8f3", 2));
        var entry = await Site.Json(request, () => addresses.GetEntry(Schulz));

        Assert.Equal(new[] { "Albers", "Huber" }, page["Data"]["List"].Select(a => (string)a["Name"]));
        Assert.Equal(new[] { "A", "H", "M", "S" }, page["shortcuts"].Select(s => (string)s));
        Assert.Equal(new[] { "Meier", "Schulz" }, next["Data"]["List"].Select(a => (string)a["Name"]));
        Assert.Equal(("Schulz", "Berlin", true), ((string)entry["Data"]["Name"], (string)entry["Data"]["Ort"], (bool)entry["Success"]));

        // The await above may have changed HttpContext.Current, and Save reads the signed-in
        // session through it.
        HttpContext.Current = request;
        // Executed as POST, since a JsonResult that denies GET throws when run for a GET.
        var saved = Site.Json(addresses.Save(new JsonDataWrapper { Data = "{\"Name\":\"Neumann\",\"Ort\":\"Bremen\"}" }), "POST");
        Assert.Equal((true, Resources.Success_Saving), ((bool)saved["IsSuccess"], (string)saved["Message"]));
        // The new record's Oid drives the read and the delete below.
        var oid = (string)saved["Data"]["Oid"];
        Assert.Equal("Neumann", (string)(await Site.Json(request, () => addresses.GetEntry(oid)))["Data"]["Name"]);

        HttpContext.Current = request;
        var deleted = Site.Json(addresses.Delete(oid), "POST");
        Assert.Equal((true, Resources.Success_Deleting), ((bool)deleted["IsSuccess"], (string)deleted["Message"]));
        var gone = await Site.Json(request, () => addresses.GetEntry(oid));
        // After the delete, GetEntry answers Success false with the not-found message instead of
        // throwing.
        Assert.Equal((false, Resources.Error_EntryNotFound), ((bool)gone["Success"], (string)gone["Error"]));
    }

    [Fact]
    public async Task Contacts_AreListedReadSavedAndDeletedAsJson()
    {
        Site.SignInBehindTheLicenceCheck("contacts");
        var request = HttpContext.Current;
        var contacts = Site.Controller<ContactController>();

        var page = await Site.Json(request, () => contacts.ChangeIndex("Name", null, 5));
        var entry = await Site.Json(request, () => contacts.GetEntry("7a0b1c2d-3e4f-4071-8293-a4b5c6d7e8f1"));
        Assert.Equal(new[] { "Huber", "Schulz" }, page["Data"]["List"].Select(c => (string)c["Name"]));
        Assert.Equal(("Anna", "Einkauf", "030 123"), ((string)entry["Data"]["Vorname"], (string)entry["Data"]["Funktion"], (string)entry["Data"]["PhonePerson"]));

        HttpContext.Current = request;
        var saved = Site.Json(contacts.Save(new JsonDataWrapper { Data = "{\"Vorname\":\"Eva\",\"Name\":\"Roth\"}" }), "POST");
        Assert.True((bool)saved["IsSuccess"]);
        // No reset is needed here: no await lies between Save and Delete, so HttpContext.Current
        // is still the request.
        var deleted = Site.Json(contacts.Delete((string)saved["Data"]["Oid"]), "POST");
        Assert.Equal((true, Resources.Success_Deleting), ((bool)deleted["IsSuccess"], (string)deleted["Message"]));
    }

    [Fact]
    public async Task TheStatus_AnswersTheNumberOfSessions()
    {
        Site.SignInBehindTheLicenceCheck("status");

        // The count of cached sessions is read after the call, and CurrentSessions must equal it.
        var status = await Site.Json(HttpContext.Current, () => Site.Controller<InsightController>().GetStatus(null));

        Assert.Equal((true, Site.Cache.GetCount<braraVio.Web.ComponentModel.IBraraVioWebSession>()), ((bool)status["Success"], (int)status["Data"]["CurrentSessions"]));
    }

    [Fact]
    public async Task AnUnknownKeyAndASessionWithoutAProvider_AreAnsweredWithTheirErrors()
    {
        Site.SignInBehindTheLicenceCheck("keys");
        var addresses = Site.Controller<AddressController>();
        // For a malformed key, Delete answers the invalid-key message and GetEntry the not-found
        // message.
        var delete = Site.Json(addresses.Delete("kein-schluessel"), "POST");
        Assert.Equal((false, Resources.Error_InvalidKey), ((bool)delete["IsSuccess"], (string)delete["Message"]));
        Assert.Equal(Resources.Error_EntryNotFound, (string)(await Site.Json(HttpContext.Current, () => addresses.GetEntry("kein-schluessel")))["Error"]);

        // A new request for a user who has no cached session.
        Site.NewRequest("niemand");
        addresses = Site.Controller<AddressController>();
        var expired = await Site.Json(HttpContext.Current, () => addresses.GetEntry(Schulz));
        // The session-expired answer carries ErrorReason "8" as a string.
        Assert.Equal((false, "8", Resources.braraVioWeb_SessionExpired), ((bool)expired["Success"], (string)expired["ErrorReason"], (string)expired["Error"]));
        // IsAlive is run as GET and, without a session, reports false.
        Assert.False((bool)Site.Json(addresses.IsAlive())["Success"]);
    }
}
