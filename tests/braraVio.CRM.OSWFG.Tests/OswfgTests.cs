/*
 * These tests check how DbRepository writes processes and workflow activities. Each test copies
 * crm.odb into a temp file with its own name and opens it through ServerClass as ADMIN. It then
 * calls DbRepository and reads the saved file back as XML to see what was stored. Records picks a
 * table's record elements by table name, and Value reads one field of a record. Some tests close
 * _db, change the table definition or the data in the file's XML, and reopen it, so that the
 * repository works on the changed database.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using braraVio.CRM.Model;
using braraVio.CRM.OSWFG;
using braraVio.Interop.DbServer;
using Xunit;
using User = braraVio.CRM.Model.User;

public sealed class OswfgTests : IDisposable
{
    /// <summary>
    /// The "N" format gives 32 hex digits without hyphens, so every test instance gets its own
    /// database file.
    /// </summary>
    private readonly string _dbFile = Path.Combine(Path.GetTempPath(), "oswfg-" + Guid.NewGuid().ToString("N") + ".odb");
    private readonly Database _db;

    public OswfgTests()
    {
        // The shipped crm.odb in the output directory is only copied, so each test starts from the
        // same data.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "crm.odb"), _dbFile);
        _db = new ServerClass().Open(_dbFile, "ADMIN", "secret");
    }

    public void Dispose() { _db.Close(); File.Delete(_dbFile); }

    /// <summary>
    /// Single throws if the named table is missing or appears twice. A table with no records gives
    /// an empty array.
    /// </summary>
    private static XElement[] Records(string file, string table)
        => XDocument.Load(file).Root.Element("tables").Elements("table").Single(t => (string)t.Attribute("name") == table).Elements("record").ToArray();

    /// <summary>
    /// The string cast of a null element gives null, so a field with no value element reads as null
    /// rather than throwing.
    /// </summary>
    private static string Value(XElement record, string field)
        => (string)record.Elements("value").FirstOrDefault(v => (string)v.Attribute("field") == field);

    [Fact]
    public void CreateProcess_WritesAProcessWithTheSubject()
    {
        new DbRepository(_db).CreateProcess("Rückruf vereinbaren");

        // Single also checks that exactly one process record was written.
        Assert.Equal("Rückruf vereinbaren", Value(Records(_dbFile, "Vorgaenge").Single(), "Betreff"));
    }

    [Fact]
    public void CreateWorkflow_CopiesTheTemplateWithShiftedDatesAndTheChosenResponsible()
    {
        // This time is taken before the call so that the due-date check below has a lower bound.
        var before = DateTime.Now;
        new DbRepository(_db).CreateWorkflow("W1", new User("BOB", "Bob Berger"));

        var process = Records(_dbFile, "Vorgaenge").Single();
        Assert.Equal("Neukunde begrüßen", Value(process, "Betreff"));
        Assert.Equal("Begrüßung eines neuen Kunden", Value(process, "Kurzbeschreibung"));
        Assert.Equal("BOB", Value(process, "Verantwortlich"));
        var activities = Records(_dbFile, "Aktivitaeten");
        Assert.Equal(new[] { "Begrüßungsanruf", "Willkommenspaket senden" }, activities.Select(a => Value(a, "Betreff")));
        // Every activity's VorgangID must equal the new process's ID, which ties each activity to
        // the process just created.
        Assert.All(activities, a => Assert.Equal(Value(process, "ID"), Value(a, "VorgangID")));
        // W1 lets the caller choose: the activities go to the chosen user, the sender stays the default.
        Assert.All(activities, a => Assert.Equal("BOB", Value(a, "Verantwortlich")));
        Assert.All(activities, a => Assert.Empty(Value(a, "Absender")));
        // 03.01.2000 12:00 is two and a half days after the template's zero date of 01.01.2000.
        var due = DateTime.Parse(Value(activities[1], "Datum"));
        // The gap must be at least 60 hours and at most 60 hours plus the test's own run time. If
        // the call took 2 s, the upper bound is 60 h 2 s, so the dates are shifted relative to the
        // moment the workflow was created.
        Assert.InRange(due - before, TimeSpan.FromHours(60), TimeSpan.FromHours(60) + (DateTime.Now - before));
    }

    [Fact]
    public void CreateWorkflow_KeepsTheTemplatesResponsibleWhenTheTemplateIsFixed()
    {
        // ADMIN is passed, but the assertions expect BOB on the activity, so for W2 the passed
        // user is not used.
        new DbRepository(_db).CreateWorkflow("W2", new User("ADMIN", "Administrator"));

        var activity = Records(_dbFile, "Aktivitaeten").Single();
        Assert.Equal("BOB", Value(activity, "Verantwortlich"));
        Assert.Equal("BOB", Value(activity, "Absender"));
    }

    [Fact]
    public void CreateWorkflow_RollsTheProcessBackWhenAnActivityCannotBeWritten()
    {
        _db.Close();
        var doc = XDocument.Load(_dbFile);
        // Only the VorAlarm field of Aktivitaeten is removed from the table definition, so the
        // process can still be written while writing its activities fails.
        doc.Root.Descendants("field").Single(f => (string)f.Parent.Attribute("name") == "Aktivitaeten" && (string)f.Attribute("name") == "VorAlarm").Remove();
        doc.Save(_dbFile);
        var db = new ServerClass().Open(_dbFile, "ADMIN", "secret");

        Assert.ThrowsAny<Exception>(() => new DbRepository(db).CreateWorkflow("W1", null));

        // After the exception, no transaction may still be open on the database.
        Assert.False(db.get_Transacting());
        Assert.Empty(Records(_dbFile, "Vorgaenge"));
        // Both the saved file and the open table's RecCount are checked, so a process left behind
        // in memory or on disk fails the test.
        Assert.Equal(0, db.Tables["Vorgaenge"].RecCount);
        db.Close();
    }

    [Fact]
    public void CreateWorkflow_WritesNothingForAnUnknownTemplate()
    {
        // Null is passed as the user. The unknown template must be rejected with ArgumentException
        // before anything reaches either table.
        Assert.Throws<ArgumentException>(() => new DbRepository(_db).CreateWorkflow("NO-SUCH", null));

        Assert.Empty(Records(_dbFile, "Vorgaenge"));
        Assert.Empty(Records(_dbFile, "Aktivitaeten"));
    }

    [Fact]
    public void GetWorkflowResponsibility_GivesNoUserWhenTheTemplatesResponsibleWasDeleted()
    {
        _db.Close();
        var doc = XDocument.Load(_dbFile);
        // The template record with oid w1 gets a Verantwortlich value that the test expects to
        // match no user.
        doc.Root.Descendants("record").Single(r => (string)r.Attribute("oid") == "w1").Elements("value").Single(v => (string)v.Attribute("field") == "Verantwortlich").Value = "FORMER";
        doc.Save(_dbFile);
        var db = new ServerClass().Open(_dbFile, "ADMIN", "secret");

        // The user comes back null while changeable still reads true. The default-user output is
        // discarded here.
        Assert.Null(new DbRepository(db).GetWorkflowResponsibility("W1", out bool changeable, out _));
        Assert.True(changeable);
        db.Close();
    }

    [Fact]
    public void GetWorkflowResponsibility_ReadsTheTemplateAndKnowsNoUnknownTemplate()
    {
        var repository = new DbRepository(_db);

        var responsible = repository.GetWorkflowResponsibility("W1", out bool changeable, out bool defaultUser);
        Assert.Equal("Administrator", responsible.FullName);
        Assert.True(changeable);
        Assert.False(defaultUser);

        // For an unknown template the result is null and changeable is false. defaultUser is not
        // checked.
        Assert.Null(repository.GetWorkflowResponsibility("NO-SUCH", out changeable, out defaultUser));
        Assert.False(changeable);
    }
}
