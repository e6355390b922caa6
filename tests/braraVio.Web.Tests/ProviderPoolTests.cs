/*
 * Tests the provider pool and the provider configuration. The first test takes the local domain
 * from the pool and has it give a crm adapter to a session of the application scope. It checks
 * that the adapter is connected and registered, then that Release disconnects and unregisters it.
 * The other two tests read the provider instances from the configuration section.
 */
using System.Linq;
using System.Web.Mvc;
using Autofac;
using braraVio.Web;
using braraVio.Web.ComponentModel;
using braraVio.Web.Configuration;
using braraVio.Web.Provider;
using braraVio.Web.Public;
using Xunit;

[Collection("site")]
public sealed class ProviderPoolTests
{
    [Fact]
    public void ThePool_HandsOutAndTakesBackAnAdapterOfTheLocalDomain()
    {
        Site.NewRequest();
        var pool = DependencyResolver.Current.GetService<IProviderPool>();
        // The upper-case name still finds the domain that DomainNames lists as "local".
        var domain = (ProviderPoolItem)pool.Get("LOCAL");
        var session = WebApiApplication.Scope.Resolve<IBraraVioWebSession>();

        var adapter = domain.GetAdapter(session, "crm");

        Assert.Equal(new[] { "local" }, pool.DomainNames);
        // The adapter's connection string is the fixture's copy of crm.odb.
        Assert.Equal((ProviderState.Connected, Site.DbFile), (adapter.State, adapter.Provider.ConnectionString));
        Assert.Same(adapter, session.ProviderAdapter);
        // ActiveAdapters is keyed by the session's id.
        Assert.Same(adapter, domain.ActiveAdapters[session.SessionId]);

        domain.Release(adapter);

        Assert.Equal(ProviderState.Disconnected, adapter.State);
        Assert.False(domain.ActiveAdapters.ContainsKey(session.SessionId));
    }

    [Fact]
    public void TheProviders_AreReadFromTheConfigurationSection()
    {
        var providers = WebConfigurationSectionHandler.Instance.OrgDataProviderInstances;

        Assert.Equal("crm", providers.DefaultProvider);
        Assert.Equal(new[] { ("crm", "crm.odb"), ("archiv", "archiv.odb") }, providers.Cast<ProviderInstance>().Select(p => (p.Name, p.Path)));
    }

    [Fact]
    public void AProvider_IsFoundByItsNameAndByItsPosition()
    {
        var providers = WebConfigurationSectionHandler.Instance.OrgDataProviderInstances;

        // Lookup by name and by position both work; position 0 is crm, the first provider
        // configured.
        Assert.Equal(("archiv.odb", "crm.odb"), (Assert.IsType<ProviderInstance>((object)providers["archiv"]).Path, Assert.IsType<ProviderInstance>((object)providers[0]).Path));
    }
}
