using System;
using System.IO;
using System.Reflection;
using braraVio.Interop.Data;
using braraVio.PrivacyCenter.ViewModel;
using Xunit;

namespace braraVio.Tests
{
    // The classify job of 120's privacy center, over the client's open database. Mono has no OleDb, which the view
    // model's constructor uses to drop the provider from the connection string, so the view model is made without it
    // and given the database as its constructor does.
    public class PrivacyCenterTests : IDisposable
    {
        private readonly string _dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName;
        private readonly ApplicationClass _app = new ApplicationClass();

        public PrivacyCenterTests()
        {
            var odb = Path.Combine(_dir, "crm.odb");
            File.WriteAllText(odb,
                "<orgdb tableType=\"SQL\"><users><user name=\"ADMIN\" password=\"pw\" /></users>" +
                "<tables><table name=\"Adressen\" /></tables></orgdb>");
            _app.OpenDatabase(odb, "ADMIN", "pw");
        }

        public void Dispose() { _app.Quit(); Directory.Delete(_dir, true); }

        [Fact]
        public void ClassifySql_ListsUnclassifiedAddressesByTheLegalFormsInTheirName()
        {
            var vm = (MainViewModel)System.Runtime.Serialization.FormatterServices.GetUninitializedObject(typeof(MainViewModel));
            vm.orgDatabase = _app.Database;
            var classify = typeof(MainViewModel).GetMethod("GetClassifySQL", BindingFlags.NonPublic | BindingFlags.Instance);
            string Sql(string type) => (string)classify.Invoke(vm, new object[] { type });

            const string legalForms = "((Name Like '% GmbH%') OR (Name Like '% AG%') OR (Name Like '% Ltd%'))";
            const string person = "((ISNULL(An, '')<>'') OR (ISNULL(Titel, '')<>'') OR (ISNULL(Vorname, '')<>''))";
            Assert.Equal("SELECT 'Adressen' AS Tablename, __Org_RecordOID, ID, LTRIM(RTRIM(Name + ' ' + ISNULL(Zusatz, ''))) AS [Name], An, Titel, Vorname FROM Adressen " +
                         "WHERE NOT " + person + " AND " + legalForms + " AND (ISNULL(Rechtsperson, '')='') ORDER BY [Name]", Sql("JuristischePerson"));
            Assert.Contains("WHERE " + person + " AND NOT " + legalForms + " AND", Sql("NatuerlichePerson"));
            Assert.Equal("", Sql("Unbekannt"));
        }
    }
}
