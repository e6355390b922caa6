/*
 * Exercises RemoteDataProvider operations end to end through WCF Message objects. Each instance
 * copies crm.odb and portal.odb into its own temp directory, which Dispose removes recursively.
 * Most tests keep a PortalConnectorService alive and open portal.odb through ProviderFactory.
 * Connect logs in as PORTAL and wraps the provider. Send/Ask serialize a request in the given
 * format, pass it to an operation taken as Func<Message, Message>, and parse the answer. The
 * theories run each operation once in JSON and once in Binary. The remaining facts cover the
 * document cache, the pool info as the service reports it, and the binary round trip of a
 * persisted variable.
 */
using System;
using System.IO;
using System.Linq;
using System.ServiceModel.Channels;
using braraVio.Common.ServiceModel;
using braraVio.Common.ServiceModel.ComponentModel;
using braraVio.OrgDataFacade.Public;
using braraVio.DataConnect.Model;
using Autofac;
using braraVio.OrgDataFacade.Model;
using braraVio.PortalConnector.Contracts.Model;
using braraVio.OrgDataFacade.Public.ComponentModel;
using braraVio.OrgDataFacade.Public.Model;
using braraVio.PortalConnector.Service;
using braraVio.PortalConnector.Service.Model;
using Xunit;

public sealed class RemoteDataProviderTests : IDisposable
{
    private readonly string _dir = Path.Combine(Path.GetTempPath(), "connector-" + Guid.NewGuid().ToString("N"));

    public RemoteDataProviderTests()
    {
        Directory.CreateDirectory(_dir);
        // Saves write only into these copies, so every test starts from the same shipped data.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "crm.odb"), Path.Combine(_dir, "crm.odb"));
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "portal.odb"), Path.Combine(_dir, "portal.odb"));
    }

    public void Dispose() => Directory.Delete(_dir, true);

    private static readonly string[] Fields = { "Name", "Ort" };

    private static RemoteDataProvider Connect(IOrgDataProvider provider)
    {
        // Open answers 0 on success; anything else stops the test here, before a remote provider
        // is built.
        Assert.Equal(0, provider.Open("PORTAL", "hafen7", null));
        var remote = new RemoteDataProvider();
        remote.SetProvider(provider, "7.0");
        return remote;
    }

    // The request goes in the given format; the service answers in its configured one (MessageFormatter.CurrentFormat).
    private static TResponse Send<TResponse, T>(Func<Message, Message> job, MessageBodyBase<T> request, FormatterMode mode) where TResponse : class where T : class
    {
        // CurrentFormat is static and shared by all tests. The finally resets it to JSON so a
        // Binary case cannot leave later tests answering in Binary.
        MessageFormatter.CurrentFormat = mode;
        try
        {
            // The request is built in the requested mode, the operation runs on it, and its reply
            // is parsed as TResponse.
            return MessageFormatter.CreateFromMessage<TResponse>(job(MessageFormatter.CreateMessage(MessageVersion.Default, "Request", request, mode)));
        }
        finally { MessageFormatter.CurrentFormat = FormatterMode.JSON; }
    }

    private static RemoteOperationResult Ask<T>(Func<Message, Message> job, MessageBodyBase<T> request, FormatterMode mode) where T : class
    {
        var result = Send<RemoteOperationResult, T>(job, request, mode);
        // On failure the assertion message joins each error's message and exception type name with
        // "; ".
        Assert.True(result.Success, string.Join("; ", result.Errors.Select(e => e.Message + " " + e.ExceptionTypename)));
        return result;
    }

    /// <summary>
    /// Every entry of the result list is cast to OrgDataShortAddress and reduced to its Name.
    /// </summary>
    private static string[] Names(RemoteOperationResult result) => ((IListQueryResult)result.Result).List.Cast<OrgDataShortAddress>().Select(a => a.Name).ToArray();

    [Theory, InlineData(FormatterMode.JSON), InlineData(FormatterMode.Binary)]
    public void ChangeIndex_AnswersTheEntriesInTheOrderOfTheIndex(FormatterMode mode)
    {
        using var service = new PortalConnectorService();
        using var provider = ProviderFactory.CreateProvider("Demo", Path.Combine(_dir, "portal.odb"), "7");
        // With the Ort index the answer starts with Jansen, where GetList without an index starts
        // with Petersen.
        var request = new RemoteChangeIndexRequest(typeof(IOrgDataShortAddress).AssemblyQualifiedName, "Ort", null, 2, -1, Fields);

        Assert.Equal(new[] { "Jansen", "Petersen" }, Names(Ask(Connect(provider).ChangeIndex, request, mode)));
    }

    [Theory, InlineData(FormatterMode.JSON), InlineData(FormatterMode.Binary)]
    public void GetIndexesFor_AnswersTheIndexesOfTheTable(FormatterMode mode)
    {
        using var service = new PortalConnectorService();
        using var provider = ProviderFactory.CreateProvider("Demo", Path.Combine(_dir, "portal.odb"), "7");

        var result = Ask(Connect(provider).GetIndexesFor, new RemoteIndexRequest<IOrgDataShortAddress>(), mode);

        // The result is cast to an array of index descriptors, each rendered as Name:Title.
        Assert.Equal(new[] { "Name:Nachname", "Ort:Stadt" }, ((IOrgDataIndexDescriptor[])result.Result).Select(i => i.Name + ":" + i.Title));
    }

    [Theory, InlineData(FormatterMode.JSON), InlineData(FormatterMode.Binary)]
    public void Save_InsertsANewRecordAndWritesAChangedOne(FormatterMode mode)
    {
        using var service = new PortalConnectorService();
        using var provider = ProviderFactory.CreateProvider("Demo", Path.Combine(_dir, "portal.odb"), "7");
        var remote = Connect(provider);
        // A record from GetNewRecord is inserted by the first Save; the expected list shows it
        // appended after the existing three.
        var added = (OrgDataShortAddress)provider.GetNewRecord<IOrgDataShortAddress>(null);
        added.Name = "Nielsen";
        added.Ort = "Aabenraa";
        var changed = (OrgDataShortAddress)provider.GetSingleEntry<IOrgDataShortAddress>(Guid.Parse("7d1e2f30a4b54c6d8e9f00112233a002"), null);
        changed.Ort = "Leer";

        // Both saves go through the same remote provider and must each report success.
        Ask(remote.Save, new RemoteSaveRequest(added), mode);
        Ask(remote.Save, new RemoteSaveRequest(changed), mode);

        // The result is read back through the provider directly, not through the remote, so it
        // shows what Save wrote to the file.
        var all = provider.GetAll<IOrgDataShortAddress>(Fields).Select(a => a.Name + "/" + ((OrgDataShortAddress)a).Ort);
        Assert.Equal(new[] { "Petersen/Flensburg", "Jansen/Leer", "Dahl/Odense", "Nielsen/Aabenraa" }, all);
    }

    [Theory, InlineData(FormatterMode.JSON), InlineData(FormatterMode.Binary)]
    public void GetList_WithoutAnOidAnswersFromTheTop(FormatterMode mode)
    {
        using var service = new PortalConnectorService();
        using var provider = ProviderFactory.CreateProvider("Demo", Path.Combine(_dir, "portal.odb"), "7");

        // Two entries come back while CountRecords reports 3, so the count is the table's total,
        // not the page size.
        var result = Ask(Connect(provider).GetList, new RemoteListRequest(typeof(IOrgDataShortAddress), 2, Fields), mode);

        Assert.Equal(new[] { "Petersen", "Jansen" }, Names(result));
        Assert.Equal(3, ((IListQueryResult)result.Result).CountRecords);
    }

    [Theory, InlineData(FormatterMode.JSON), InlineData(FormatterMode.Binary)]
    public void GetDocument_AnswersTheDocumentsFirstBlock(FormatterMode mode)
    {
        using var service = new PortalConnectorService();
        using var provider = ProviderFactory.CreateProvider("Demo", Path.Combine(_dir, "portal.odb"), "7");
        var request = new RemoteDocumentRequest { DocumentOid = Guid.Parse("7d1e2f30-a4b5-4c6d-8e9f-00112233d001") };

        // Send is used instead of Ask because the answer is a RemoteDocumentResponse, which has no
        // Success flag to check.
        var response = Send<RemoteDocumentResponse, RemoteDocumentRequest>(Connect(provider).GetDocument, request, mode);

        Assert.Equal("Angebot", System.Text.Encoding.ASCII.GetString(response.DocData));
    }

    [Fact]
    public void DocumentCache_ServesALinkedDocumentFromItsFile()
    {
        var linked = Path.Combine(_dir, "angebot.txt");
        File.WriteAllText(linked, "Angebot");
        using var cache = new OrgDocumentCache();

        // The info has only a link name, no stored data; the cache must read the content from the
        // linked file.
        var key = cache.Add(new OrgDataDocumentInfo { DocType = 1, LinkName = linked });

        Assert.NotEqual(Guid.Empty, key);
        Assert.Equal("Angebot", System.Text.Encoding.ASCII.GetString(cache.GetDocumentPart(key, 0).DocData));
    }

    [Fact]
    public void RemoteDataProvider_AnswersAListRequestThroughTheOrgDataProvider()
    {
        // The service's constructor builds its container, whose OrgDataProvider the factory resolves.
        using var service = new PortalConnectorService();
        // This test uses crm.odb with its own login, unlike the portal.odb tests above.
        using var provider = ProviderFactory.CreateProvider("Demo", Path.Combine(_dir, "crm.odb"), "7");
        Assert.Equal(0, provider.Open("ADMIN", "secret", null));
        var remote = new RemoteDataProvider();
        remote.SetProvider(provider, "7.0");

        // Oid holds Guid.Empty in braces format. This message is built without a format argument,
        // so it uses that overload's default.
        var request = new RemoteListRequest(typeof(IOrgDataShortAddress), 3, new[] { "Name", "Ort" }) { Oid = Guid.Empty.ToString("B") };
        Message response = remote.GetList(MessageFormatter.CreateMessage(MessageVersion.Default, "GetList", request));
        var result = MessageFormatter.CreateFromMessage<RemoteOperationResult>(response);

        Assert.True(result.Success, string.Join("; ", result.Errors.Select(e => e.Message)));
        var list = (IListQueryResult)result.Result;
        // Adressen has 5 records, and only the 3 requested are listed.
        Assert.Equal(("Adressen", 5), (list.Table, list.CountRecords));
        Assert.Equal(new[] { "Schulz", "Huber", "Meier" }, list.List.Cast<OrgDataShortAddress>().Select(a => a.Name));
    }

    [Fact]
    public void PoolInfo_OfTheServiceIsReadAsTheGuiReadsIt()
    {
        using var service = new PortalConnectorService();
        var session = Guid.NewGuid();
        var remote = new RemoteDataProvider();
        // No provider is set; only the version string matters here. "7.0" is read back below as
        // ServerVersion 7.0.0.0.
        remote.SetProvider(null, "7.0");
        var pool = PortalConnectorService.IoCContainer.Resolve<IConnectorProviderPool>();
        // The pool's Add returns the domain item, and the adapter is registered in its
        // ActiveAdapters under the session.
        pool.Add("acme").ActiveAdapters[session] = new RemoteDataProviderAdapter { Username = "ADMIN", WebSessionId = session, RemoteProvider = remote };

        // 090's PoolInfoViewModel reads the service's answer this way.
        var info = MessageBodyBase<ConnectorPoolInfo>.CreateFrom(new InteractionService().GetPoolInfo());

        // Single throws unless the pool holds exactly this one domain.
        var domain = info.RegisteredDomains.Single();
        Assert.Equal(("acme", "acme"), (info.DomainNames.Single().Name, domain.Domain));
        var adapter = domain.ActiveAdapters[session];
        Assert.Equal(("ADMIN", "1.0", new Version(7, 0, 0, 0)), (adapter.Username, adapter.ProviderVersion, adapter.ServerVersion));
        // The pool comes from the static IoCContainer and outlives this test, so it is emptied for
        // tests that resolve it later.
        pool.Clear();
    }

    [Fact]
    public void RemotePersistedVariable_IsReadBackFromItsBinaryArray()
    {
        var variable = new RemotePersistedVariable { Name = "Mandant", Type = OrgDataValueTypes.Long, Value = 42 };

        var read = RemotePersistedVariable.CreateFrom(variable.ToBinaryArray());

        // The cast to object makes the third tuple item an object. The check passes only if Value
        // comes back as a boxed int 42, not as a long.
        Assert.Equal(("Mandant", OrgDataValueTypes.Long, (object)42), (read.Name, read.Type, read.Value));
    }
}
