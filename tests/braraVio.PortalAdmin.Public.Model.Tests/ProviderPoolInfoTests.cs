/*
 * Checks that ProviderPoolInfo snapshots an IProviderPool. It builds a Moq pool with one local
 * item and one remote item. The info is serialized with BinaryFormatter and read back, and every
 * assertion runs on that deserialized copy. So the checks cover only what survives serialization:
 * count, domain names, pending adapter keys and the remote item's adapter data.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.Serialization.Formatters.Binary;
using braraVio.DataConnect.Model;
using braraVio.PortalAdmin.Public.Model;
using braraVio.Web.Public;
using Moq;
using Xunit;

public class ProviderPoolInfoTests
{
    [Fact]
    public void ProviderPoolInfo_SnapshotsThePoolAndItsRemoteAdapters()
    {
        var session = Guid.NewGuid();
        // Mock.Of turns each == in the predicate into a property setup, so this adapter returns
        // the session, host and culture given.
        var adapter = Mock.Of<IProviderAdapter>(a => a.WebSessionId == session && a.HostAddress == "10.0.0.7" && a.CurrentCultureName == "de-DE");
        var local = Mock.Of<IProviderPoolItem>(i => i.Domain == "local");
        var remote = new Mock<IRemoteProviderPoolItem>();
        remote.SetupGet(i => i.Domain).Returns("acme");
        remote.SetupGet(i => i.CustomerId).Returns("4711");
        remote.SetupGet(i => i.IsRemotePoolItem).Returns(true);
        // The active adapter is keyed by the session Guid; the copy is indexed by that same key
        // when it is checked.
        remote.SetupGet(i => i.ActiveAdapters).Returns(new Dictionary<Guid, IProviderAdapter> { [session] = adapter });
        remote.SetupGet(i => i.PendingAdapters).Returns(new Dictionary<Guid, IProviderAdapter>());
        // Pending adapters are keyed by Guid.Empty. The copy exposes them as the sequence of their
        // keys, compared below with a one-element array of Guid.Empty.
        var pending = new Dictionary<Guid, IProviderAdapter> { [Guid.Empty] = adapter };
        var pool = Mock.Of<IProviderPool>(p => p.Count == 2 && p.DomainNames == new[] { "local", "acme" }
            && p.AuthenticationIds == new List<Guid> { session } && p.RegisteredDomains == new[] { local, remote.Object }
            && p.PendingAdapters == pending);

        var info = new ProviderPoolInfo(pool);
        ProviderPoolInfo copy;
        using (var stream = new MemoryStream())
        {
            new BinaryFormatter().Serialize(stream, info);
            // Rewinding is required; without it Deserialize would start reading at the end of the
            // written data.
            stream.Position = 0;
            copy = (ProviderPoolInfo)new BinaryFormatter().Deserialize(stream);
        }

        Assert.Equal((2, "local,acme"), (copy.Count, string.Join(",", copy.DomainNames)));
        Assert.Equal(new[] { Guid.Empty }, copy.PendingAdapters);
        // IsRemotePoolItem was never set up on the local mock, so it reports the default false,
        // and the copy must keep that.
        Assert.False(copy.RegisteredDomains[0].IsRemotePoolItem);
        var acme = copy.RegisteredDomains[1];
        Assert.Equal(("acme", "4711", true), (acme.Domain, acme.CustomerId, acme.IsRemotePoolItem));
        Assert.Equal(("10.0.0.7", "de-DE"), (acme.ActiveAdapters[session].HostAddress, acme.ActiveAdapters[session].CurrentCultureName));
    }
}
