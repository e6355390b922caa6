/*
 * Tests the SQL text that SQlDataBaseProvider builds for a search, and also its profile copy and
 * batch loading, all without a SQL Server. Each test takes a provider whose constructor never ran.
 * It fills by reflection the private fields and properties a method reads, then invokes non-public
 * query builders by name through Call. Adressen gives a table with one column for each way of
 * matching a term: plain like, phonetic and full-text. The query tests look only for fragments of
 * the result, so clause order and spacing outside those fragments are not pinned down.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization;
using System.Threading;
using System.Threading.Tasks;
using braraVio.Interop.Data;
using braraVio.Search;
using braraVio.Search.Config;
using braraVio.Search.Model;
using Xunit;

// The provider reads the schema from SQL Server in its constructor, which can't be had here: the
// tests take a provider without that step and run its own code above the server.
public class SearchTests
{
    /// <summary>
    /// GetUninitializedObject skips every constructor and field initializer, so each field of the
    /// provider is null or zero until a test sets it.
    /// </summary>
    private static SQlDataBaseProvider Provider() => (SQlDataBaseProvider)FormatterServices.GetUninitializedObject(typeof(SQlDataBaseProvider));

    /// <summary>
    /// Finds only non-public instance methods, so a public or overloaded name makes the lookup
    /// fail. An exception thrown inside the invoked method reaches the test wrapped in
    /// TargetInvocationException.
    /// </summary>
    private static object Call(SQlDataBaseProvider provider, string method, params object[] args)
        => typeof(SQlDataBaseProvider).GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(provider, args);

    /// <summary>
    /// ID is the key the query selects. Name, Ort and Notiz all carry Search and differ only in the
    /// flag that picks how the term is matched: plain, UsePhonetic or HasFullTextIndex.
    /// </summary>
    private static TableModel Adressen()
    {
        var table = new TableModel { Name = "Adressen", CanRead = true, Search = true };
        table.Columns.Add(new ColumnModel { Name = "ID", Table = "Adressen", Type = SQLFieldType.Text, CanRead = true, IsPrimaryKey = true });
        table.Columns.Add(new ColumnModel { Name = "Name", Table = "Adressen", Type = SQLFieldType.Text, CanRead = true, Search = true });
        table.Columns.Add(new ColumnModel { Name = "Ort", Table = "Adressen", Type = SQLFieldType.Text, CanRead = true, Search = true, UsePhonetic = true });
        table.Columns.Add(new ColumnModel { Name = "Notiz", Table = "Adressen", Type = SQLFieldType.Text, CanRead = true, Search = true, HasFullTextIndex = true });
        return table;
    }

    [Fact]
    public void CopyProfile_RoundTripsTheProfileThroughItsXml()
    {
        // Id 7 and IsShared true are set so the asserts below can show that the copy resets both
        // instead of carrying them over.
        var profile = new Profile { Id = 7, Name = "Adressen", Owner = "BOB", IsShared = true };
        profile.TableProfiles.Add(new TableProfile { Name = "Adressen", Search = true, ColumnProfiles = new List<ColumnProfile> { new ColumnProfile { Name = "Name", Search = true, Select = true, UsePhonetic = true } } });

        var copy = Provider().CopyProfile(profile, "Kopie");

        Assert.Equal("Kopie", copy.Name);
        // The copy gets Id -1 and is not shared, whatever the source held; its name comes from the
        // second argument.
        Assert.Equal(-1, copy.Id);
        Assert.False(copy.IsShared);
        var column = Assert.Single(Assert.Single(copy.TableProfiles).ColumnProfiles);
        // The tuple checks all four column values in one assert, so a flag lost in the copy shows
        // up as a tuple mismatch.
        Assert.Equal(("Name", true, true, true), (column.Name, column.Search, column.Select, column.UsePhonetic));
    }

    [Fact]
    public void PrimaryKeyQuery_SearchesEachColumnByItsKindWithinTheUsersTenants()
    {
        // Works on a copy of search.odb under a unique temp name, so the opened database can
        // change and be deleted without touching the file shipped beside the tests.
        string file = Path.Combine(Path.GetTempPath(), "search-" + Guid.NewGuid().ToString("N") + ".odb");
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "search.odb"), file);
        var app = new ApplicationClass();
        app.OpenDatabase(file, "ADMIN", "secret");
        var provider = Provider();
        // _application is filled first, then the private GetUserTenants result is stored in the
        // public UserTenants property, whose value ends up in the query's tenant clause.
        typeof(SQlDataBaseProvider).GetField("_application", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(provider, app);
        typeof(SQlDataBaseProvider).GetProperty("UserTenants").SetValue(provider, Call(provider, "GetUserTenants"));

        // The input holds one bare word and one double-quoted phrase, and each of them gets its
        // own group of clauses in the query.
        var query = (string)Call(provider, "GeneratePrimaryKeyQuery", Adressen(), "Meier \"Hans Peter\"");

        Assert.StartsWith("select ID", query);
        Assert.Contains("from [Adressen]", query);
        // A bare word is matched anywhere in a plain column, wrapped in % wildcards, as an N''
        // Unicode literal.
        Assert.Contains("[Name] like N'%Meier%'", query);
        // A phonetic column must match the term on both DoubleMetaPhone and SOUNDEX, not just one
        // of them.
        Assert.Contains("(dbo.DoubleMetaPhone([Ort]) = dbo.DoubleMetaPhone(N'Meier') and SOUNDEX([Ort]) = SOUNDEX(N'Meier'))", query);
        Assert.Contains("CONTAINS([Notiz], N'\"Meier\"')", query);
        // A quoted phrase loses its quotes and is compared to plain columns without wildcards,
        // while full-text columns get it quoted again inside CONTAINS.
        Assert.Contains("[Name] like N'Hans Peter'", query);
        Assert.Contains("CONTAINS([Notiz], N'\"Hans Peter\"')", query);
        // The tenant mask from UserTenants comes last, with a trailing space, so only rows sharing
        // at least one tenant bit with the user match.
        Assert.EndsWith(" and __Org_Tenants & 5 > 0 ", query);
        // A term containing a single quote gives an empty string instead of a query.
        Assert.Equal("", Call(provider, "GeneratePrimaryKeyQuery", Adressen(), "O'Brien"));
        app.Quit();
        File.Delete(file);
    }

    [Fact]
    public void PrimaryKeyQuery_UsesFreetextWhenAskedAndLeavesOutPermissionsTheUserLacks()
    {
        var provider = Provider();
        // UseFreeText switches the full-text column from CONTAINS to Freetext, while the quoting
        // of the term stays the same.
        provider.UseFreeText = true;
        // _orgPermissionGroups holds the user's groups; each group becomes one like test on the
        // permission column.
        typeof(SQlDataBaseProvider).GetField("_orgPermissionGroups", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(provider, new List<string> { "Vertrieb" });
        var table = Adressen();
        // A column flagged IsOrgGroupPermissionColumn is not searched for the term even though
        // Search is true; instead it limits rows to the user's groups.
        table.Columns.Add(new ColumnModel { Name = "__Org_ReadPerm_Adressen", Type = SQLFieldType.Text, CanRead = true, Search = true, IsOrgGroupPermissionColumn = true });

        var query = (string)Call(provider, "GeneratePrimaryKeyQuery", table, "Meier");

        Assert.Contains("Freetext([Notiz], N'\"Meier\"')", query);
        Assert.DoesNotContain("[__Org_ReadPerm_Adressen] like N'%Meier%'", query);
        // The column is padded with spaces, so a group matches only as a whole space-separated
        // word. An empty column lets every user see the row.
        Assert.Contains("(' ' + __Org_ReadPerm_Adressen + ' ' like '% Vertrieb %' or [__Org_ReadPerm_Adressen] = '')", query);
        // UserTenants was never set here, so the mask renders as 0 and the tenant clause is still
        // added.
        Assert.EndsWith(" and __Org_Tenants & 0 > 0 ", query);
    }

    [Fact]
    public void PrimaryKeyQuery_MatchesALongNumberExactly()
    {
        var table = Adressen();
        // SQLFieldType.Digit makes this a number column, which is compared differently from the
        // text columns.
        table.Columns.Add(new ColumnModel { Name = "Nummer", Table = "Adressen", Type = SQLFieldType.Digit, CanRead = true, Search = true });

        var query = (string)Call(Provider(), "GeneratePrimaryKeyQuery", table, "123456789");

        // A term made only of digits is compared to the number column with = and without quotes.
        Assert.Contains("[Nummer] = 123456789 ", query);
    }

    [Fact]
    public void DocumentQuery_WithoutFullTextIndexLooksForThePhraseAsWritten()
    {
        var provider = Provider();
        var documents = new TableModel { Name = "__Org_Documents" };
        // DocText has no HasFullTextIndex, which is the case this test covers; the Tables list set
        // below holds only this table.
        documents.Columns.Add(new ColumnModel { Name = "DocText", Table = "__Org_Documents", Type = SQLFieldType.Text });
        typeof(SQlDataBaseProvider).GetProperty("Tables").SetValue(provider, new List<TableModel> { documents });
        var table = Adressen();
        table.Columns.Add(new ColumnModel { Name = "__Org_RecordOID", Table = "Adressen", Type = SQLFieldType.Text });
        table.Columns.Add(new ColumnModel { Name = "Anlage", Table = "Adressen", Type = SQLFieldType.Text, CanRead = true, Search = true, IsDocumentColumn = true });

        var query = (string)Call(provider, "GenerateDocumentQuery", table, "\"Hans Peter\"");

        // Without a full-text index, the phrase is searched with like and % wildcards, its double
        // quotes removed, as a literal without the N prefix.
        Assert.Contains("and DocText like '%Hans Peter%'", query);
    }

    // Relations that the primary-key query reads: the first read holds the batch until the gate
    // opens, and every read then fails, as a lost connection to the server would.
    private sealed class GatedRelations : List<RelationModel>, IEnumerable<RelationModel>
    {
        /// <summary>
        /// Entered tells the test that the batch has reached the relations read. Gate holds that
        /// read until the test has a second caller waiting.
        /// </summary>
        public readonly ManualResetEventSlim Entered = new ManualResetEventSlim(), Gate = new ManualResetEventSlim();

        /// <summary>
        /// Explicit interface implementation, so only code that enumerates through
        /// IEnumerable&lt;RelationModel&gt; hits the gate; List&lt;T&gt;'s own GetEnumerator stays
        /// as it is.
        /// </summary>
        IEnumerator<RelationModel> IEnumerable<RelationModel>.GetEnumerator()
        {
            Entered.Set();
            Gate.Wait();
            // The method has no yield, so it is not an iterator: the wait and the throw happen as
            // soon as GetEnumerator is called, not on the first MoveNext.
            throw new InvalidOperationException("connection lost");
        }
    }

    [Fact]
    public void LoadRecords_ACallerWaitingOnAFailedBatchGoesOnWhenItEnds()
    {
        var provider = Provider();
        var relations = new GatedRelations();
        typeof(SQlDataBaseProvider).GetProperty("Relations").SetValue(provider, relations);
        var table = new TableModel { Name = "Projekte", CanRead = true, Search = true };
        table.Columns.Add(new ColumnModel { Name = "ID", Table = "Projekte", Type = SQLFieldType.Text, CanRead = true, Select = true, IsPrimaryKey = true });
        var result = new TableResult("", table, provider, null);

        // The returned task runs the batch. Entered.Wait makes sure the batch is blocked inside
        // the gate before the second caller starts.
        Task first = result.LoadRecordsAsync(10);
        relations.Entered.Wait();
        // The synchronous call is meant to wait on the running batch and get its failure as an
        // AggregateException. The exception is swallowed so that only the thread's ending is
        // checked.
        var second = new Thread(() => { try { result.LoadRecords(10); } catch (AggregateException) { } }) { IsBackground = true };
        second.Start();
        while (second.IsAlive && (second.ThreadState & ThreadState.WaitSleepJoin) == 0) Thread.Sleep(1);
        relations.Gate.Set();

        // The failed batch surfaces through the task as an AggregateException.
        Assert.Throws<AggregateException>(() => first.Wait());
        // The 5 second limit turns a caller left waiting after the failure into a false result
        // instead of a hung test run.
        Assert.True(second.Join(5000));
        // IsBusy must be cleared even though the batch ended with an exception.
        Assert.False(result.IsBusy);
    }
}
