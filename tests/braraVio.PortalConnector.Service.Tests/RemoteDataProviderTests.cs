using System;
using System.IO;
using System.Linq;
using System.ServiceModel.Channels;
using braraVio.Common.ServiceModel;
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
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "crm.odb"), Path.Combine(_dir, "crm.odb"));
    }

    public void Dispose() => Directory.Delete(_dir, true);

    [Fact]
    public void RemoteDataProvider_AnswersAListRequestThroughTheOrgDataProvider()
    {
        // The service's constructor builds its container, whose OrgDataProvider the factory resolves.
        using var service = new PortalConnectorService();
        using var provider = ProviderFactory.CreateProvider("Demo", Path.Combine(_dir, "crm.odb"), "7");
        Assert.Equal(0, provider.Open("ADMIN", "secret", null));
        var remote = new RemoteDataProvider();
        remote.SetProvider(provider, "7.0");

        var request = new RemoteListRequest(typeof(IOrgDataShortAddress), 3, new[] { "Name", "Ort" }) { Oid = Guid.Empty.ToString("B") };
        Message response = remote.GetList(MessageFormatter.CreateMessage(MessageVersion.Default, "GetList", request));
        var result = MessageFormatter.CreateFromMessage<RemoteOperationResult>(response);

        Assert.True(result.Success, string.Join("; ", result.Errors.Select(e => e.Message)));
        var list = (IListQueryResult)result.Result;
        Assert.Equal(("Adressen", 5), (list.Table, list.CountRecords));
        Assert.Equal(new[] { "Schulz", "Huber", "Meier" }, list.List.Cast<OrgDataShortAddress>().Select(a => a.Name));
    }

    [Fact]
    public void PoolInfo_OfTheServiceIsReadAsTheGuiReadsIt()
    {
        using var service = new PortalConnectorService();
        var session = Guid.NewGuid();
        var remote = new RemoteDataProvider();
        remote.SetProvider(null, "7.0");
        var pool = PortalConnectorService.IoCContainer.Resolve<IConnectorProviderPool>();
        pool.Add("acme").ActiveAdapters[session] = new RemoteDataProviderAdapter { Username = "ADMIN", WebSessionId = session, RemoteProvider = remote };

        // 090's PoolInfoViewModel reads the service's answer this way.
        var info = MessageBodyBase<ConnectorPoolInfo>.CreateFrom(new InteractionService().GetPoolInfo());

        var domain = info.RegisteredDomains.Single();
        Assert.Equal(("acme", "acme"), (info.DomainNames.Single().Name, domain.Domain));
        var adapter = domain.ActiveAdapters[session];
        Assert.Equal(("ADMIN", "1.0", new Version(7, 0, 0, 0)), (adapter.Username, adapter.ProviderVersion, adapter.ServerVersion));
        pool.Clear();
    }
}
