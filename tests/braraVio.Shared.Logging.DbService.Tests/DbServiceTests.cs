/*
 * Tests the service that keeps per-add-on log settings in an orgdb database, both through
 * CrmHost.exe run under mono and through direct calls. Each test gets its own temp folder holding
 * a small orgdb file. In it, the add-on ids Dms and Mail come from the prefixes of database
 * property names, while the user's level and file format sit in the user's private properties.
 * Dispose deletes the folder after each test.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using braraVio.Interop.Data;
using braraVio.Interop.DbServer;
using braraVio.Shared.Logging.DbService;
using braraVio.Shared.Logging.Model;
using log4net.Core;
using Xunit;

public sealed class DbServiceTests : IDisposable
{
    /// <summary>
    /// xUnit makes a new instance for every test, so each test gets its own folder and tests can
    /// run side by side.
    /// </summary>
    private readonly string _dir = Path.Combine(Path.GetTempPath(), "dbservice-" + Guid.NewGuid().ToString("N"));
    private readonly string _dbFile;

    public DbServiceTests()
    {
        Directory.CreateDirectory(_dir);
        _dbFile = Path.Combine(_dir, "crm.odb");
        // Dms has a logger name and a user level set; Mail has only a version, so its logger name
        // and level must fall back.
        File.WriteAllText(_dbFile, @"<orgdb>
  <users><user name=""ADMIN"" password=""secret""><properties/><private>
    <property name=""Dms_loglevel"">Debug</property><property name=""LogFileFormat"">XML/Text</property></private></user></users>
  <properties>
    <property name=""Dms_version"">1.2</property><property name=""Dms_name"">Document Scan</property><property name=""Dms_loggername"">braraVio.Dms</property>
    <property name=""Mail_Version"">3</property>
  </properties>
  <tables><table name=""Address""><field name=""Name"" type=""BSTR""/></table></tables>
</orgdb>");
    }

    public void Dispose() => Directory.Delete(_dir, true);

    /// <summary>
    /// The database path and login always come first, then the given arguments. All are joined with
    /// spaces and left unquoted, so an argument holding a space would split in two.
    /// </summary>
    private (int ExitCode, string Output) Host(params string[] args)
    {
        string host = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CrmHost.exe");
        var start = new ProcessStartInfo("mono", "\"" + host + "\" " + string.Join(" ", new[] { _dbFile, "ADMIN", "secret" }.Concat(args)))
        { RedirectStandardOutput = true, RedirectStandardError = true, UseShellExecute = false };
        using var process = Process.Start(start);
        // Standard output is read to its end before standard error, and the text keeps that order.
        string output = process.StandardOutput.ReadToEnd() + process.StandardError.ReadToEnd();
        process.WaitForExit();
        return (process.ExitCode, output);
    }

    [Fact]
    public void Host_InteropService_ReadsPresetLevelAndFormatOfTheUser()
    {
        // '+' separates calls made in turn on the same service; the add-on is asked for by its
        // logger name written in upper case.
        var (exitCode, output) = Host("braraVio.Shared.Logging.DbService.Interop.InteropBraravioService",
            "Initialize", "@db", "+", "TryToGetPresetAddOnLogLevel", "BRARAVIO.DMS", "_", "+", "GetLogFileFormat");

        Assert.Equal(0, exitCode);
        // Initialize prints nothing. The out level prints on its own line after the lookup's
        // result, and the upper-case name still finds the Dms entry.
        Assert.Equal(new[] { "Result: True", "AddOnLogLevel: Debug", "Result: XML/Text" },
            output.Split(new[] { '\n', '\r' }, StringSplitOptions.RemoveEmptyEntries));
    }

    [Fact]
    public void Host_RefusesUnknownProgId()
    {
        var (exitCode, output) = Host("braraVio.NoSuch.AddOn", "Run");

        // An unknown ProgId gives a nonzero exit code and names the ProgId in the output.
        Assert.NotEqual(0, exitCode);
        Assert.Contains("Unknown ProgId 'braraVio.NoSuch.AddOn'", output);
    }

    [Fact]
    public void Service_ListsAddOnsAndSavesTheUsersLevel()
    {
        Database db = new ServerClass().Open(_dbFile, "ADMIN", "secret");
        var service = new BraravioService(db);

        var addOns = service.GetAddOns().OrderBy(a => a.Name).ToList();
        Assert.Equal(new[] { "Dms", "Mail" }, addOns.Select(a => a.Name));
        Assert.Equal("braraVio.Dms", addOns[0].LoggerName);
        // Debug comes from the user's private Dms_loglevel.
        Assert.Equal(Level.Debug, addOns[0].LogLevel);
        Assert.Equal("Mail", addOns[1].LoggerName);      // no <id>_loggername: the id
        Assert.Equal(Level.Warn, addOns[1].LogLevel);    // no <id>_loglevel: the default

        addOns[1].LogLevel = Level.Error;
        // The database is closed and opened again, so the saved level must be read back from the
        // file.
        service.SaveLogLevel(addOns[1]);
        db.Close();

        var reopened = new BraravioService(new ServerClass().Open(_dbFile, "ADMIN", "secret"));
        // The lookup by id ignores case: mail finds Mail.
        Assert.True(reopened.TryToGetPresetAddOnLogLevel("mail", out Level level));
        Assert.Equal(Level.Error, level);
        Assert.False(reopened.TryToGetPresetAddOnLogLevel("unknown", out level));
        // A failed lookup still sets the out level, to Warn.
        Assert.Equal(Level.Warn, level);
    }

    [Fact]
    public void Converters_MapTextBothWays_UnknownTextGivesDefaults()
    {
        Assert.Equal(Level.Fatal, LevelConverter.ConvertToLevel("FATAL"));
        // Unknown level text gives Warn rather than throwing.
        Assert.Equal(Level.Warn, LevelConverter.ConvertToLevel("verbose"));
        Assert.Equal("Off", LevelConverter.ConvertToString(Level.Off));
        // Trace has no text mapping and throws instead of falling back.
        Assert.Throws<ArgumentOutOfRangeException>(() => LevelConverter.ConvertToString(Level.Trace));

        // Both parts are accepted in either order and any case.
        Assert.Equal(LogFileFormat.XmlAndText, LogFileFormatConverter.ConvertToLogFileFormat("text/xml"));
        Assert.Equal(LogFileFormat.Text, LogFileFormatConverter.ConvertToLogFileFormat("Text"));
        // Unknown format text gives the enum's default value.
        Assert.Equal(default(LogFileFormat), LogFileFormatConverter.ConvertToLogFileFormat("html"));
        Assert.Equal("XML/Text", LogFileFormatConverter.ConvertToString(LogFileFormat.XmlAndText));
    }

    [Fact]
    public void ClientStandIn_KeepsActiveTableAndExecutedCommands()
    {
        var app = new ApplicationClass();
        app.OpenDatabase(_dbFile, "ADMIN", "secret");
        OrgDataCommandEnum? seen = null;
        // add_Command subscribes to the Command event; the handler records the command it sees and
        // lets it proceed.
        app.add_Command((OrgDataCommandEnum command, out bool proceed) => { seen = command; proceed = true; });

        app.ShowTable(app.Database.Tables["Address"]);
        app.ExecuteCommand(OrgDataCommandEnum.EDIT_NEW_RECORD);

        Assert.Equal("Address", app.ActiveTable.Name);
        // EDIT_NEW_RECORD is both recorded and raised as CMD_USE_EDIT_NEWRECORD.
        Assert.Equal(new[] { OrgDataCommandEnum.CMD_USE_EDIT_NEWRECORD }, app.ExecutedCommands);
        Assert.Equal(OrgDataCommandEnum.CMD_USE_EDIT_NEWRECORD, seen);
        app.Quit();
    }
}
