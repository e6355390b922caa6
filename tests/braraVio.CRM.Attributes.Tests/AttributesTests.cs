/*
 * Tests the attribute repository against a private copy of crm.odb: the constructor copies and
 * opens it, and Dispose quits the application and deletes the copy. Repository positions Adressen
 * on address 1, makes a table active, snapshots it as an InitialState and builds a DbRepository
 * over a new session. StoredValues reads the copied file directly as XML, so write tests check
 * what reached the file rather than what the repository reports. The tests cover reading the
 * group, attribute and value tree, changes to one record or to all marked records, attribute sets,
 * and the refusal of a table without attribute configuration.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;
using braraVio.CRM.Attributes.DataAccess;
using braraVio.CRM.Attributes.DataModel;
using braraVio.CRM.Attributes.Gui;
using braraVio.CRM.Model;
using braraVio.Interop.Data;
using Xunit;

public sealed class AttributesTests : IDisposable
{
    /// <summary>
    /// A GUID in the name gives each test instance its own file, so a test that writes to the
    /// database leaves the others' data untouched.
    /// </summary>
    private readonly string _dbFile = Path.Combine(Path.GetTempPath(), "attributes-" + Guid.NewGuid().ToString("N") + ".odb");
    private readonly ApplicationClass _app = new ApplicationClass();

    public AttributesTests()
    {
        // The copy keeps the shipped crm.odb unchanged. File.Copy throws if the target already
        // exists, which the unique name rules out.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "crm.odb"), _dbFile);
        _app.OpenDatabase(_dbFile, "ADMIN", "secret");
    }

    /// <summary>
    /// Quit comes before the delete so the application is finished with the database before its
    /// file is removed.
    /// </summary>
    public void Dispose() { _app.Quit(); File.Delete(_dbFile); }

    // The client shows the attributes of address 1 (Müller GmbH); the window takes this snapshot
    // of it (052's ManagedWindows.Initialize) and works in its own session.
    private DbRepository Repository(string activeTable = "Adressmerkmale")
    {
        var addresses = _app.Database.Tables["Adressen"];
        // Find looks the key up through the active index, so "ID" has to be set first for "1" to
        // mean the address with ID 1.
        addresses.Indexes.SetActiveIndex("ID");
        addresses.Find("1");
        _app.ActiveTable = _app.Database.Tables[activeTable];
        // ActiveMaster is the active table's master table. When there is none, the ?. operator
        // leaves the parent OID null.
        var state = new InitialState { ActiveTable = _app.ActiveTable, ActiveTableParentOid = _app.ActiveTable.ActiveMaster?.RecordOid };
        // The repository gets the application together with a separate session from NewSession,
        // matching the window's own session.
        return new DbRepository(_app, _app.Database.NewSession(), state);
    }

    private static AttributeValue Value(DbRepository repository, string group, string attribute, string value)
    {
        var g = repository.GetGroups().Single(x => x.Name == group);
        var a = repository.GetAttributes(g).Single(x => x.Name == attribute);
        // A null value takes the attribute's first value. The date attribute uses this because its
        // only value is the picker placeholder. Single above throws on a missing or duplicated
        // group or attribute name, and First throws when no value matches.
        return repository.GetAttributeValues(a).First(x => value == null || x.Name == value);
    }

    /// <summary>
    /// Picks the records under the element named Adressmerkmale whose AdresseID field equals the
    /// given id and returns each one's Wert field in file order. For example, address 1 starts with
    /// just CRM.
    /// </summary>
    private string[] StoredValues(string addressId)
        => XDocument.Load(_dbFile).Root.Descendants("record")
            .Where(r => (string)r.Parent.Attribute("name") == "Adressmerkmale" && r.Elements("value").Any(v => (string)v.Attribute("field") == "AdresseID" && v.Value == addressId))
            .Select(r => r.Elements("value").Single(v => (string)v.Attribute("field") == "Wert").Value).ToArray();

    // 052's ManagedWindows.Initialize, which the client calls before it opens a window: the snapshot
    // of what the client shows and the window's own session on the client's tenant, from which the
    // window builds its repository (AttributesWindow's constructor).
    [Fact]
    public void ManagedWindowsInitialize_HandsTheWindowTheClientsRecordInItsOwnSession()
    {
        var addresses = _app.Database.Tables["Adressen"];
        addresses.Indexes.SetActiveIndex("ID");
        addresses.Find("1");
        _app.ActiveTable = _app.Database.Tables["Adressmerkmale"];
        // Set on the client's tables so that the assertion on the window's session can show the
        // setting was carried over.
        _app.Database.Tables.ShowRecordsForAllTenants = true;
        var windows = new ManagedWindows();

        windows.Initialize(_app);

        // Local helper that reads ManagedWindows' private fields by reflection. Initialize only
        // stores its results there.
        object Field(string name) => typeof(ManagedWindows).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(windows);
        var session = (braraVio.Interop.DbServer.Database)Field("_dbNewSession");
        var state = (InitialState)Field("_initialState");
        Assert.NotSame(_app.Database, session);
        Assert.True(session.Tables.ShowRecordsForAllTenants);
        Assert.Same(_app.ActiveTable, state.ActiveTable);
        // Adressen is the master of Adressmerkmale here, so the snapshot's parent OID is the OID
        // of the address that Find positioned.
        Assert.Equal(addresses.RecordOid, state.ActiveTableParentOid);
        var repository = new DbRepository(_app, session, state);
        Assert.Equal("Müller GmbH", repository.ParentRecordInfo);
        Assert.Equal(new[] { "CRM" }, repository.GetCurrentAttributeValues().Select(v => v.Name));
    }

    [Fact]
    public void ReadsTheGroupAttributeValueTreeAndTheRecordsValues()
    {
        var repository = Repository();

        Assert.Equal("Müller GmbH", repository.ParentRecordInfo);
        Assert.Equal(new[] { "Interessen", "Status" }, repository.GetGroups().Select(g => g.Name));
        var interests = repository.GetGroups()[0];
        Assert.Equal(new[] { "Produkte", "Betreuer", "Letzter Kontakt" }, repository.GetAttributes(interests).Select(a => a.Name));
        Assert.Equal(new[] { "CRM", "ERP" }, repository.GetAttributeValues(repository.GetAttributes(interests)[0]).Select(v => v.Name));
        // The user placeholder gives one value per user, the date placeholder the date picker.
        var users = repository.GetAttributeValues(repository.GetAttributes(interests)[1]);
        Assert.Equal(new[] { "ADMIN", "BOB" }, users.Select(v => v.Name));
        Assert.All(users, v => Assert.Equal(AttributeValue.ValueTypeEnum.User, v.ValueType));
        Assert.Equal(DefaultNames.ContentPicker, repository.GetAttributeValues(repository.GetAttributes(interests)[2]).Single().Name);
        // A value without a workflow of its own takes its group's, with the template's responsible.
        var status = Value(repository, "Status", "Kundenstatus", "Neukunde");
        Assert.Equal("W1", status.WorkflowId);
        Assert.Equal("ADMIN", status.WorkflowResponsible.Name);
        Assert.Equal(new[] { "CRM" }, repository.GetCurrentAttributeValues().Select(v => v.Name));
    }

    [Fact]
    public void AddsUpdatesAndRemovesAValueOnTheCurrentRecord()
    {
        var repository = Repository();
        var value = Value(repository, "Interessen", "Produkte", "ERP");

        // With false, only the current record changes. AddedCount is 1, and address 1's stored
        // values go from CRM to CRM, ERP.
        Assert.Equal(1, repository.AddAttribute(value, false).AddedCount);
        Assert.Equal(new[] { "CRM", "ERP" }, StoredValues("1"));
        var added = repository.GetCurrentAttributeValues().Single(v => v.Name == "ERP");
        Assert.Equal("Produkte", added.Attribute.Name);

        added.Memo = "seit 2024";
        Assert.Equal(1, repository.UpdateAttribute(added).UpdatedCount);
        Assert.Equal("seit 2024", repository.GetCurrentAttributeValues().Single(v => v.Name == "ERP").Memo);

        Assert.Equal(1, repository.RemoveAttribute(added).DeletetCount);
        Assert.Equal(new[] { "CRM" }, StoredValues("1"));
        // Removing an entry that is already gone gives a count of 0 rather than an exception.
        Assert.Equal(0, repository.RemoveAttribute(added).DeletetCount);
    }

    [Fact]
    public void AddsAValueToAllMarkedRecords()
    {
        var repository = Repository();
        var progress = new List<double>();
        // Collects the count from each progress event, one event per marked record handled.
        repository.UpdateProgress += (sender, e) => progress.Add(e.count);

        var results = repository.AddAttribute(Value(repository, "Interessen", "Produkte", "ERP"), true);

        Assert.Equal(2, results.AddedCount);
        Assert.Empty(results.FailedAttributeRecords.FailedRecords);
        // Two marked records give progress 0.5 after the first and 1.0 after the second. Address 3
        // is not marked and gets nothing.
        Assert.Equal(new[] { 0.5, 1.0 }, progress);
        Assert.Equal(new[] { "CRM", "ERP" }, StoredValues("1"));
        Assert.Equal(new[] { "ERP" }, StoredValues("2"));
        Assert.Empty(StoredValues("3"));
    }

    [Fact]
    public void KeepsAnAttributeSetAndReadsItBack()
    {
        var repository = Repository();
        var crm = Value(repository, "Interessen", "Produkte", "CRM");
        // An AttributeValue built on an Attribute built from a group alone stands for the whole
        // Status group.
        var wholeStatusGroup = new AttributeValue(new braraVio.CRM.Attributes.DataModel.Attribute(repository.GetGroups()[1]));

        var set = repository.AddAttributeSet("Messe", null, new DateTime(2099, 12, 31), new List<AttributeValue> { crm, wholeStatusGroup });

        var read = Assert.Single(repository.GetAttributeSetList());
        Assert.Equal(set.Oid, read.Oid);
        Assert.Equal("Messe", read.Name);
        Assert.Equal(new DateTime(2099, 12, 31), read.ValidTo);
        // AttributeValues lists only the concrete value entries, so the group entry is absent
        // here.
        Assert.Equal(new[] { "CRM" }, read.AttributeValues.Select(v => v.Name));
        // The group entry is expanded into all the values of the group's attributes.
        Assert.Equal(new[] { "CRM", "Neukunde", "Stammkunde" }, read.AttributeValuesExtended.Select(v => v.Name));

        Assert.True(repository.RemoveAttributeSet(read));
        Assert.Empty(repository.GetAttributeSetList());
    }

    [Fact]
    public void UpdatesAnAttributeSetAndReadsEachValueBackOnce()
    {
        var repository = Repository();
        var set = repository.AddAttributeSet("Messe", null, null, new List<AttributeValue> { Value(repository, "Interessen", "Produkte", "CRM") });

        // The update deletes the set and inserts it anew: the new set must not take the old one's number.
        repository.UpdateAttributeSet(set, null, new DateTime(2099, 12, 31));

        var read = Assert.Single(repository.GetAttributeSetList());
        Assert.Equal(new DateTime(2099, 12, 31), read.ValidTo);
        // CRM appears exactly once after the delete and reinsert.
        Assert.Equal(new[] { "CRM" }, read.AttributeValues.Select(v => v.Name));
    }

    [Fact]
    public void KeepsUserAndDateValuesOfASetThroughTheirSerialisation()
    {
        var repository = Repository();
        var bob = Value(repository, "Interessen", "Betreuer", "BOB");
        var date = Value(repository, "Interessen", "Letzter Kontakt", null);
        date.Memo = "Messegespräch";

        repository.AddAttributeSet("Betreuung", null, null, new List<AttributeValue> { bob, date });

        var values = repository.GetAttributeSetList().Single().AttributeValues;
        // The user value keeps its user name, and the date value comes back as the picker
        // placeholder with its memo.
        Assert.Equal(new[] { "BOB", DefaultNames.ContentPicker }, values.Select(v => v.Name));
        Assert.Equal(AttributeValue.ValueTypeEnum.User, values[0].ValueType);
        Assert.Equal(AttributeValue.ValueTypeEnum.Date, values[1].ValueType);
        Assert.Equal("Messegespräch", values[1].Memo);
    }

    [Fact]
    public void RefusesATableWithoutAttributeConfigTables()
    {
        // The DbRepository constructor throws a plain Exception naming the table when Adressen
        // itself is the active table.
        var error = Assert.Throws<Exception>(() => Repository("Adressen"));
        Assert.Equal("Table Adressen is not supported", error.Message);
    }
}
