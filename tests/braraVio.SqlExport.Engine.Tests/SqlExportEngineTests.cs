/*
 * Runs the SQL export engine against test databases while no SQL Server answers. Each test writes
 * or copies an .odb file into a fresh temp location. It then runs either the engine or an
 * OrgDbController on that file. Finally it checks the logged lines, the Success flag and the files
 * left on disk. NoSqlServer and NewEngine are the shared setup: the first builds a connection
 * string to a loopback port nobody holds, and the second gathers every LogMessage line in the
 * order it was raised. The script test also writes a registry entry, which it deletes once its
 * asserts have passed.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading.Tasks;
using braraVio.Common.Crypto;
using Microsoft.Win32;
using Xunit;

namespace braraVio.SqlExport.Engine.Tests;

public class SqlExportEngineTests
{
    // The registration of the braraVio program whose folder holds Scripts\ (ScriptController).
    private const string ServerClsid = @"CLSID\{814C1295-C409-4F53-B97F-EA53E739236F}\LocalServer32";

    // A SQL Server address where none listens: the engine's SQL work ends at its connection.
    private static string NoSqlServer(string database)
    {
        // Port 0 lets the system pick a free port. Starting and at once stopping the listener
        // frees that port again, so the returned address has no listener unless another process
        // takes the port in between.
        var listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        int port = ((IPEndPoint)listener.LocalEndpoint).Port;
        listener.Stop();
        // Connect Timeout=3 cuts the failed connection attempt to three seconds, down from
        // SqlClient's default of 15.
        return $"Data Source=localhost,{port};Initial Catalog={database};User ID=sa;Password=x;Connect Timeout=3";
    }

    /// <summary>
    /// The handler is attached before the engine is returned, so lines raised from the very start
    /// of RunAsync are kept. The list keeps them in raise order, and the asserts that look at "the
    /// next line" depend on that order.
    /// </summary>
    private static Engine70 NewEngine(List<string> messages)
    {
        var engine = new Engine70();
        engine.LogMessage += message => messages.Add(message);
        return engine;
    }

    [Fact]
    public async Task Scripts_run_only_when_their_certificate_verifies()
    {
        // The name is "N"-formatted: a Guid as 32 hex digits without dashes, so repeated or
        // parallel runs never share a folder.
        string install = Path.Combine(Path.GetTempPath(), "SqlExportScripts" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(Path.Combine(install, "Programs"));
        Directory.CreateDirectory(Path.Combine(install, "Scripts"));
        // The file is empty. Only its path is used, through the registry entry below, and its
        // folder's parent also holds the Scripts folder created above.
        string server = Path.Combine(install, "Programs", "OrgDbServer.exe");
        File.WriteAllText(server, "");
        // On a 64-bit system the 32-bit view of HKCR lies under WOW6432Node, so the registration
        // goes there. On a 32-bit system the plain path is used.
        string key = (Environment.Is64BitOperatingSystem ? @"WOW6432Node\" : "") + ServerClsid;
        // CreateSubKey also opens the key if it already exists. The empty name addresses the key's
        // default value, which receives the executable path.
        using (RegistryKey registration = Registry.ClassesRoot.CreateSubKey(key))
            registration.SetValue("", server);

        // A script signed as the braraVio scripts are: its text, then the comment with the text's hash.
        const string script = "UPDATE [<<SQL-ORG-DB-NAME>>].dbo.[__Org_DbProps] SET [Value] = N'1' WHERE [Name] = N'Test'";
        string certificate = "\n/* **\n" + PasswordHashProvider.CreateHash(script) + "\n*/\n";
        File.WriteAllText(Path.Combine(install, "Scripts", "signed.sql"), script + certificate);
        // altered.sql changes N'1' to N'2' but keeps the hash of the original text, so its text no
        // longer matches its certificate. signed.sql's text still matches.
        File.WriteAllText(Path.Combine(install, "Scripts", "altered.sql"), script.Replace("N'1'", "N'2'") + certificate);

        var messages = new List<string>();
        using var engine = NewEngine(messages);
        engine.DatabasePath = Path.Combine(install, "crm.odb");
        engine.ConnectionString = NoSqlServer("crm");
        // With this option the run works through the files in Scripts rather than exporting from
        // the database.
        engine.Options = ExportOptionsEnum.OSE_EXPORT_SCRIPTS_ONLY;
        await engine.RunAsync();

        // After finds the "Bearbeite: " line for a file and returns the line logged right after
        // it, which is that script's outcome. If the line is absent, IndexOf gives -1 and the +1
        // reads messages[0].
        string After(string file) => messages[messages.IndexOf("Bearbeite: " + file) + 1];
        Assert.Equal("Zertifikat konnte nicht validiert werden!", After("altered.sql"));
        // The signed script goes on to the SQL Server, which is not there.
        Assert.StartsWith("Fehler: ", After("signed.sql"));
        // Success stays true although one script was rejected and the other failed at the SQL
        // Server. In this mode, per-script failures are logged rather than ending the run as
        // failed.
        Assert.True(engine.Success);
        // The false argument keeps DeleteSubKeyTree from throwing if the key is already gone.
        Registry.ClassesRoot.DeleteSubKeyTree(key, false);
        Directory.Delete(install, true);
    }

    [Fact]
    public async Task Export_reads_the_database_and_its_options_then_stops_at_the_sql_connection()
    {
        string folder = Path.Combine(Path.GetTempPath(), "SqlExport" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(folder);
        string odb = Path.Combine(folder, "export.odb");
        // The fixture comes from the test output folder and is copied into a private folder. This
        // keeps the Logs folder the run writes, and any other file, beside the copy only.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "export.odb"), odb);

        var messages = new List<string>();
        using var engine = NewEngine(messages);
        engine.DatabasePath = odb;
        engine.UserName = "ADMIN";
        engine.Password = "secret";
        engine.DestSqlDatabase = "crm";
        engine.ConnectionString = NoSqlServer("crm");
        engine.Options = ExportOptionsEnum.OSE_EXPORT_FROM_ODB;

        // In this export mode the failed connection leaves RunAsync as a SqlException, unlike the
        // scripts-only run, which returned normally.
        await Assert.ThrowsAsync<SqlException>(() => engine.RunAsync());

        Assert.Contains("braraVio Version 4.0.0", messages);
        Assert.Contains("Benutzername: ADMIN", messages);
        Assert.Contains("Erkannte Option: NESTED_READ_PERMISSION_TRIGGERS", messages);
        // The indexes are rebuilt and the unique one checked before the connection.
        Assert.Contains("Tabelle Order, Index Customer", messages);
        Assert.Contains("Stelle Verbindung zum SQL-Server her.", messages);
        Assert.Contains("Beim Export ist ein Fehler aufgetreten.", messages);
        Assert.False(engine.Success);
        // The protocol of the run lies beside the database.
        Assert.Single(Directory.GetFiles(Path.Combine(folder, "Logs", "OrgSqlExport")));
        // The source keeps its data: no backup is made of a failed run.
        Assert.Equal(new[] { odb }, Directory.GetFiles(folder));
        Directory.Delete(folder, true);
    }

    [Fact]
    public async Task Duplicates_in_a_unique_index_are_marked_and_end_the_export()
    {
        string odb = Path.Combine(Path.GetTempPath(), "SqlExportDuplicates" + Guid.NewGuid().ToString("N") + ".odb");
        // The only unique index is on Nummer, and the records hold K1, K2 and k2. K2 and k2 differ
        // only in case, and the asserts below show both are treated as duplicates, while K1 is
        // not.
        File.WriteAllText(odb, @"<orgdb><users><user name=""ADMIN"" password=""secret""/></users><tables><table name=""Kunden"">
  <field name=""Nummer"" type=""BSTR""/><index name=""Nummer"" field=""Nummer"" unique=""true""/>
  <record oid=""{5B0D2F44-1C4A-4B7E-9A51-3C1F2E6D7A11}""><value field=""Nummer"">K1</value></record>
  <record oid=""{5B0D2F44-1C4A-4B7E-9A51-3C1F2E6D7A12}""><value field=""Nummer"">K2</value></record>
  <record oid=""{5B0D2F44-1C4A-4B7E-9A51-3C1F2E6D7A13}""><value field=""Nummer"">k2</value></record></table></tables></orgdb>");

        var messages = new List<string>();
        using var engine = NewEngine(messages);
        engine.DatabasePath = odb;
        engine.UserName = "ADMIN";
        engine.Password = "secret";
        engine.ConnectionString = NoSqlServer("crm");
        engine.Options = ExportOptionsEnum.OSE_EXPORT_FROM_ODB;

        // No exception is expected here: the duplicate check ends the run before it reaches the
        // SQL connection.
        await engine.RunAsync();

        Assert.Contains("Bitte entfernen Sie die überflüssigen Duplikate.", messages);
        Assert.False(engine.Success);
        // The document is reloaded from disk, so the marks attribute, holding the user's name,
        // must have been written to the file. K1 stays unmarked.
        var marked = System.Xml.Linq.XDocument.Load(odb).Descendants("record").Where(r => (string)r.Attribute("marks") == "ADMIN");
        Assert.Equal(new[] { "K2", "k2" }, marked.Select(r => r.Value));
        File.Delete(odb);
    }

    [Fact]
    public async Task Connection_string_without_provider_keeps_a_password_holding_an_equals_sign()
    {
        string odb = Path.Combine(Path.GetTempPath(), "SqlExportConnection" + Guid.NewGuid().ToString("N") + ".odb");
        // The stored string carries a Provider part and a password that itself contains '='.
        File.WriteAllText(odb, @"<orgdb connectionString=""Provider=SQLOLEDB;Data Source=srv;Initial Catalog=crm;User ID=sa;Password=ab=cd"">
  <users><user name=""ADMIN"" password=""secret""/></users><tables/></orgdb>");

        await using (var controller = new Controllers.OrgDbController(odb, ExportOptionsInternal.Test))
        {
            controller.Open("ADMIN", "secret");
            // SqlConnectionStringBuilder rejects a Provider keyword, so this parse succeeds only
            // if the provider part was removed.
            var connection = new SqlConnectionStringBuilder(controller.ConnectionStringNoProvider);

            Assert.Equal("srv", connection.DataSource);
            // Had the value been split at every '=', the password would come back as "ab" or the
            // parse would fail. Only the first '=' of a pair may separate key and value.
            Assert.Equal("ab=cd", connection.Password);
        }
        File.Delete(odb);
    }

    [Fact]
    public async Task Indirect_master_tables_of_a_relation_cycle_are_listed_once()
    {
        string odb = Path.Combine(Path.GetTempPath(), "SqlExportCycle" + Guid.NewGuid().ToString("N") + ".odb");
        // The two relations point opposite ways, so each table is a master of the other and
        // following masters runs in a cycle.
        File.WriteAllText(odb, @"<orgdb><users><user name=""ADMIN"" password=""secret""/></users><tables>
  <table name=""Kunden""><field name=""Nummer"" type=""BSTR""/><field name=""Projekt"" type=""BSTR""/></table>
  <table name=""Projekte""><field name=""Nummer"" type=""BSTR""/><field name=""Kunde"" type=""BSTR""/></table></tables>
  <relations><relation name=""KundenProjekte"" master=""Kunden"" detail=""Projekte""/><relation name=""ProjekteKunden"" master=""Projekte"" detail=""Kunden""/></relations></orgdb>");

        await using (var controller = new Controllers.OrgDbController(odb, ExportOptionsInternal.Test))
        {
            controller.Open("ADMIN", "secret");
            // The cache is built after Open and before Tables and GetIndirectMasterTables are
            // used, the order this test keeps.
            controller.CreateTableCache();
            Interop.DbServer.Table[] masterTables = null;
            // masterTables starts as null and is filled through ref. Starting at Projekte, the
            // result holds Projekte first, then Kunden, with no repeat when the cycle leads back
            // to Projekte.
            controller.GetIndirectMasterTables(controller.Tables["Projekte"], ref masterTables);

            Assert.Equal(new[] { "Projekte", "Kunden" }, masterTables.Select(t => t.Name));
        }
        File.Delete(odb);
    }
}
