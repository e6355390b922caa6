/*
 * Tests the property injector and the Server/Database API on a small XML .odb. The file is written
 * in the constructor, for each test, into its own temp folder, which Dispose deletes. The file has
 * one user, ADMIN with password pw, a connection string, and one table Address with a single field
 * Name whose Caption is "Name". The tests apply definitions through the injector and read the
 * result back through a newly opened Server. They also check that a wrong password is refused,
 * that a rollback leaves the file text unchanged, and how licence queries are answered.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using braraVio.Interop.DbServer;
using braraVio.OdbPropertyManager.Model;
using Xunit;

namespace braraVio.Tests
{
    public class OrgDbPropertyInjectorTests : IDisposable
    {
        /// <summary>
        /// xUnit creates a new instance for each test, so every test gets its own folder and file.
        /// </summary>
        private readonly string _dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName;
        private readonly string _odb;

        public OrgDbPropertyInjectorTests()
        {
            _odb = Path.Combine(_dir, "crm.odb");
            File.WriteAllText(_odb,
                "<orgdb connectionString=\"Data Source=.;Initial Catalog=Crm\"><users><user name=\"ADMIN\" password=\"pw\" /></users>" +
                "<tables><table name=\"Address\"><field name=\"Name\" type=\"BSTR\"><property name=\"Caption\">Name</property></field></table></tables></orgdb>");
        }

        public void Dispose() => Directory.Delete(_dir, true);

        /// <summary>
        /// The definitions are parsed from UTF-8 bytes in memory, with no file on disk.
        /// </summary>
        private static OrgDbPropertyReader Definitions(string xml)
        {
            var reader = new OrgDbPropertyReader();
            reader.ParseFromStream(new MemoryStream(Encoding.UTF8.GetBytes(xml)));
            return reader;
        }

        private Field NameField(Database db) => db.Tables["Address"].Fields["Name"];

        [Fact]
        public void Execute_AppliesDefinitionsAndSkipsUnknownTargets()
        {
            // Open is called before Execute, the order this test relies on.
            var injector = new OrgDbPropertyInjector { Filename = _odb, Username = "ADMIN", Password = "pw" };
            injector.Open();
            // Only the first target names an existing table and field. The Nowhere table and the
            // Nothing field do not exist, and Execute must pass over them without throwing.
            injector.Execute(Definitions(
                "<definitions><target table=\"Address\" field=\"Name\"><property name=\"Caption\">Full name</property><property name=\"Width\">40</property></target>" +
                "<target table=\"Nowhere\" field=\"Name\"><property name=\"Caption\">x</property></target>" +
                "<target table=\"Address\" field=\"Nothing\"><property name=\"Caption\">x</property></target></definitions>"));

            // A new Server opens the same file to read what the injector left there.
            var db = new Server().Open(_odb, "ADMIN", "pw");
            Assert.Equal("Full name", NameField(db).Properties["Caption"].Value);
            Assert.Equal("40", NameField(db).Properties["Width"].Value);
            // Both counts stay at one, so the unknown targets created no table and no field.
            Assert.Equal(1, db.Tables.Count);
            Assert.Equal(1, db.Tables["Address"].Fields.Count);
            db.Close();
        }

        [Fact]
        public void GetConnectionString_ReturnsTheDatabasesConnectionString()
        {
            using (var injector = new OrgDbPropertyInjector { Filename = _odb, Username = "ADMIN", Password = "pw" })
                Assert.Equal("Data Source=.;Initial Catalog=Crm", injector.GetConnectionString());
        }

        [Fact]
        public void Open_WithWrongPassword_IsRefused()
        {
            var injector = new OrgDbPropertyInjector { Filename = _odb, Username = "ADMIN", Password = "wrong" };
            // The COMException's ErrorCode carries the HRESULT, which is compared with the enum
            // value.
            var e = Assert.Throws<COMException>(() => injector.Open());
            Assert.Equal((int)OrgDbErrorEnum.ORGDB_E_WRONGPASSWORD, e.ErrorCode);
        }

        [Fact]
        public void Rollback_LeavesTheFileAsItWas()
        {
            // The exact text is kept so the file can be compared character for character after the
            // rollback.
            var before = File.ReadAllText(_odb);
            var db = new Server().Open(_odb, "ADMIN", "pw");
            db.BeginTransaction();
            NameField(db).Properties["Caption"].Value = "Changed";
            // Both an edited value and a newly created property have to be undone by the rollback.
            NameField(db).Properties.Create("New", 1);
            db.Rollback();
            db.Close();

            Assert.Equal(before, File.ReadAllText(_odb));
            // A fresh open still reads the original Caption "Name".
            Assert.Equal("Name", NameField(new Server().Open(_odb, "ADMIN", "pw")).Properties["Caption"].Value);
        }

        [Fact]
        public void LicenceQuestions_AnswerNotLicensed()
        {
            var db = new Server().Open(_odb, "ADMIN", "pw");
            // With no licences present, feature queries answer false, the collection is empty and
            // IsItem finds nothing.
            Assert.False(db.get_LicenseHasFeature("OSWEBCL"));
            Assert.Equal(0, db.Licenses.Count);
            Assert.False(db.Licenses.IsItem("GNR"));
        }
    }
}
