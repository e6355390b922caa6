using System;
using System.Linq;
using System.Threading.Tasks;
using braraVio.Web.Controllers;
using braraVio.Web.Models;
using braraVio.Web.Properties;
using Newtonsoft.Json.Linq;
using Xunit;

[Collection("site")]
public sealed class DataControllerTests
{
    private const string Schulz = "5a0b1c2d-3e4f-4071-8293-a4b5c6d7e8f1";

    [Fact]
    public async Task Addresses_AreListedReadSavedAndDeletedAsJson()
    {
        Site.SignInBehindTheLicenceCheck("list");
        var addresses = Site.Controller<AddressController>();

        var page = Site.Json(await addresses.ChangeIndex("Name", null, 2));
        var next = Site.Json(await addresses.GetList(page["Data"]["Oid"]?.ToString(), 2));
        var entry = Site.Json(await addresses.GetEntry(Schulz));

        Assert.Equal(new[] { "Albers", "Huber" }, page["Data"]["List"].Select(a => (string)a["Name"]));
        Assert.Equal(new[] { "A", "H", "M", "S" }, page["shortcuts"].Select(s => (string)s));
        Assert.Equal(new[] { "Albers", "Huber" }, next["Data"]["List"].Select(a => (string)a["Name"]));
        Assert.Equal(("Schulz", "Berlin", true), ((string)entry["Data"]["Name"], (string)entry["Data"]["Ort"], (bool)entry["Success"]));

        var saved = Site.Json(addresses.Save(new JsonDataWrapper { Data = "{\"Name\":\"Neumann\",\"Ort\":\"Bremen\"}" }), "POST");
        Assert.Equal((true, Resources.Success_Saving), ((bool)saved["IsSuccess"], (string)saved["Message"]));
        var oid = (string)saved["Data"]["Oid"];
        Assert.Equal("Neumann", (string)Site.Json(await addresses.GetEntry(oid))["Data"]["Name"]);

        var deleted = Site.Json(addresses.Delete(oid), "POST");
        Assert.Equal((true, Resources.Success_Deleting), ((bool)deleted["IsSuccess"], (string)deleted["Message"]));
        Assert.Equal((false, Resources.Error_EntryNotFound), ((bool)Site.Json(await addresses.GetEntry(oid))["Success"], (string)Site.Json(await addresses.GetEntry(oid))["Error"]));
    }

    [Fact]
    public async Task AnUnknownKeyAndASessionWithoutAProvider_AreAnsweredWithTheirErrors()
    {
        Site.SignInBehindTheLicenceCheck("keys");
        var addresses = Site.Controller<AddressController>();
        Assert.Equal((false, Resources.Error_InvalidKey), ((bool)Site.Json(addresses.Delete("kein-schluessel"), "POST")["IsSuccess"], (string)Site.Json(addresses.Delete("kein-schluessel"), "POST")["Message"]));
        Assert.Equal(Resources.Error_EntryNotFound, (string)Site.Json(await addresses.GetEntry("kein-schluessel"))["Error"]);

        Site.NewRequest("niemand");
        addresses = Site.Controller<AddressController>();
        var expired = Site.Json(await addresses.GetEntry(Schulz));
        Assert.Equal((false, "8", Resources.braraVioWeb_SessionExpired), ((bool)expired["Success"], (string)expired["ErrorReason"], (string)expired["Error"]));
        Assert.False((bool)Site.Json(addresses.IsAlive())["Success"]);
    }
}
