/*
 * Every test signs in through SignIn, which copies records.odb to a file named after the user and
 * registers that file as an OrgDb instance of the same name. It then signs in with that name as
 * the provider as well, so each test reads and writes its own copy. The user names must differ
 * between tests, because the copy refuses to overwrite an existing file.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using System.Web;
using System.Web.Mvc;
using braraVio.PortalConnector.Contracts.Model;
using braraVio.Web.Controllers;
using braraVio.Web.Data;
using braraVio.Web.Models;
using braraVio.Web.Properties;
using Xunit;

/// <summary>
/// New records, a process's relations, a too-long text, the country letters and an activity's
/// document, on records.odb (addresses, a contact, a process of the second address, an activity
/// with a packed text document, countries), an OrgDb instance of the site database of its own.
/// </summary>
[Collection("site")]
public sealed class RecordTests
{
    [Fact]
    public void NewRecords_AreEmptyEntriesOfTheirOwnTable()
    {
        SignIn("new");

        // The data of each new record is checked only for the presence of its table's fields.
        var address = (Newtonsoft.Json.Linq.JObject)Site.Json(Site.Controller<AddressController>().GetNewRecord())["Data"];
        var process = (Newtonsoft.Json.Linq.JObject)Site.Json(Site.Controller<ProcessController>().GetNewRecord())["Data"];
        var activity = (Newtonsoft.Json.Linq.JObject)Site.Json(Site.Controller<ActivityController>().GetNewRecord())["Data"];

        Assert.True(address.ContainsKey("Ort") && address.ContainsKey("Plz"));
        Assert.True(process.ContainsKey("Betreff"));
        Assert.True(activity.ContainsKey("Datum"));
    }

    [Fact]
    public async Task AProcess_IsReadWithItsRelations()
    {
        SignIn("relations");

        // With true as the second argument, the answer is expected to carry a Relations list next
        // to Data.
        var entry = await Site.Json(HttpContext.Current, () => Site.Controller<ProcessController>().GetEntry("3b2c3d4e-5f60-4172-8293-0a1b2c3d4e01", true));

        Assert.Equal("Messestand Linz", (string)entry["Data"]["Betreff"]);
        // Single() fails if no relation, or more than one, is named Adressen.
        Assert.Equal("Brandt", (string)entry["Relations"].Single(r => (string)r["Name"] == "Adressen")["Value"]);
    }

    [Fact]
    public async Task AnActivitysAndAProcesssRelations_AreNamedAsTheirTables()
    {
        SignIn("entryrelations");
        var request = HttpContext.Current;

        var activity = await Site.Json(request, () => Site.Controller<ActivityController>().GetEntry("4b2c3d4e-5f60-4172-8293-0a1b2c3d4e01", true));
        var process = await Site.Json(request, () => Site.Controller<ProcessController>().GetEntry("3b2c3d4e-5f60-4172-8293-0a1b2c3d4e01", true));

        // The activity answer spells its list "relations" and the process answer "Relations";
        // JObject lookups are case-sensitive, so each keeps its own spelling.
        Assert.Equal(new[] { "Adressen", "Ansprechpartner" }, activity["relations"].Select(r => (string)r["Name"]));
        Assert.Equal(new[] { "Adressen", "Ansprechpartner" }, process["Relations"].Select(r => (string)r["Name"]));
    }

    [Fact]
    public void ATooLongName_IsRefusedWithTheLengthMessage()
    {
        SignIn("length");

        // Forty-one characters, beyond the 30 that the expected message names.
        var saved = Site.Json(Site.Controller<AddressController>().Save(new JsonDataWrapper { Data = "{\"Name\":\"" + new string('x', 41) + "\",\"Ort\":\"Bremen\"}" }), "POST");

        Assert.Equal((false, Resources.Error_FailedSaving), ((bool)saved["IsSuccess"], (string)saved["Message"]));
        // Exactly one field error is expected, for Name.
        Assert.Equal(("Name", "Feld darf nur 30 Zeichen lang sein"), ((string)saved["Errors"].Single()["Fieldname"], (string)saved["Errors"].Single()["Message"]));
    }

    [Fact]
    public void TheCountryLetters_AreTheFirstLettersOfTheCountriesTable()
    {
        SignIn("countries");

        // The JsonResult is not executed; its Data is read directly as the list of letters.
        var letters = (IEnumerable<string>)((JsonResult)Site.Controller<AddressController>().CountryShortcutList("NameDe")).Data;

        Assert.Equal(new[] { "D", "Ö" }, letters);
    }

    [Fact]
    public void AnActivitysDocument_IsDownloadedUnderItsFileName()
    {
        SignIn("document");

        // The document comes back as a FileContentResult that is read in memory.
        var file = (FileContentResult)Site.Controller<ActivityController>().Document("5b2c3d4e-5f60-4172-8293-0a1b2c3d4e01");

        // The contents are decoded as UTF-8, so the umlaut must survive the unpacking.
        Assert.Equal(("Angebot 4711.txt", "text/plain", "Angebot 4711: 3 Stühle, 1 Tisch.\n"), (file.FileDownloadName, file.ContentType, Encoding.UTF8.GetString(file.FileContents)));
    }

    /// <summary>
    /// Signs the user in to a copy of records.odb, registered in the site database under the user's name.
    /// </summary>
    private static void SignIn(string user)
    {
        // The file lies in the fixture's temporary folder and is deleted with it.
        var file = Path.Combine(Site.Dir, user + ".odb");
        // File.Copy throws if the file exists, so each user name may be used only once per run.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "records.odb"), file);
        using (var context = new OrgDataWebContext("OrgDataWebContext"))
        {
            // The instance name equals the user name, which is passed below as the provider name
            // as well.
            context.OrgDbInstances.Add(new OrgDbInstance { Name = user, OdbPath = file, ServerVersion = "7", Oid = Guid.NewGuid() });
            context.SaveChanges();
        }

        // The sign-in asserts that the copy opens as ADMIN with the password "secret".
        Site.SignInBehindTheLicenceCheck(user, user);
    }
}
