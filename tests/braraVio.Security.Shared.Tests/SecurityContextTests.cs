/*
 * Tests SecurityContext login, logoff, access checks and creation from an odbx file, against a
 * mocked facade and authentication store. The test constructor adds three users. Each user's
 * password hash sits on the user, and the matching salt sits in a separate authentication list
 * under the same object id. CreateContext hands both stores to the context through a child
 * lifetime scope on Scope. It also records the user id each facade resolve received, so tests can
 * see when the context rebinds its store.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading;
using System.Threading.Tasks;
using Autofac;
using braraVio.Common.Cache;
using braraVio.Common.ComponentModel;
using braraVio.Common.Crypto;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Security.Contracts;
using braraVio.Security.Data;
using Moq;
using Xunit;

namespace braraVio.Security.Shared.Tests;

/// <summary>
/// What the host program registers (listed in app.config beside the security module): the shared cache.
/// </summary>
public class HostModule : Autofac.Module
{
    /// <summary>
    /// The cache is a single instance for the container, so every resolve of IBraraVioCache gets
    /// the same object; CacheDescriptor is new on each resolve.
    /// </summary>
    protected override void Load(ContainerBuilder builder)
    {
        builder.RegisterType<BraraVioCache>().As<IBraraVioCache>().SingleInstance();
        builder.RegisterType<CacheDescriptor>().As<ICacheDescriptor>();
    }
}

public class SecurityContextTests
{
    /// <summary>
    /// Static, so every test instance expects the same id; the facade returns it as the value
    /// stored under InstanceIdTag.
    /// </summary>
    private static readonly Guid InstanceId = Guid.NewGuid();
    private readonly Mock<ISecurityDataFacade> _facade = new();
    private readonly List<IUser> _users = new();
    private readonly List<IAuthenticationInfo> _authentications = new();
    /// <summary>The user id each resolved facade was bound to (null for none).</summary>
    private readonly List<object> _facadeUsers = new();

    public SecurityContextTests()
    {
        // Returns the live list, so users added after this setup are seen as well.
        _facade.Setup(f => f.UsersReadonly).Returns(_users);
        // The login result reports this value as SecurityInstanceId.
        _facade.Setup(f => f.FindByName<IDataProperty>(SecurityContext.InstanceIdTag))
               .Returns(new DataProperty(Guid.NewGuid(), SecurityContext.InstanceIdTag, InstanceId.ToString()));
        AddUser("bob", "secret");
        // The locked and retired users have the right password, so their refusal can only come
        // from the flag.
        AddUser("locked", "secret").IsLocked = true;
        AddUser("retired", "secret").IsRetired = true;
    }

    private User AddUser(string name, string password)
    {
        // The hash goes on the user and the salt into the matching AuthenticationInfo, linked by
        // the same ObjectId.
        var hash = PasswordHashProvider.CreateHashInfo(password);
        var user = new User(Guid.NewGuid(), name, false) { Password = hash.Hash };
        _users.Add(user);
        _authentications.Add(new AuthenticationInfo { ObjectId = user.ObjectId, HashValue = hash.Salt });
        return user;
    }

    /// <summary>The context as the program creates it, its data stores handed in through its scope.</summary>
    private SecurityContext CreateContext()
    {
        var authentication = new Mock<IAuthenticationContext>();
        // A new queryable is built on each call, so later additions to the list still show up.
        authentication.Setup(a => a.AuthenticationsReadonly).Returns(() => _authentications.AsQueryable());
        var context = new SecurityContext("Data Source=security", "Data Source=authentication");
        context.Scope = ComponentFactory.CurrentScope.BeginLifetimeScope(b =>
        {
            // A delegate registration, so each resolve runs this code and logs the userObjectId it
            // was given; the same mock is returned every time.
            b.Register((_, p) =>
            {
                // Null is logged when the resolve carried no userObjectId, which is how a store
                // bound to no user shows up.
                _facadeUsers.Add(p.OfType<NamedParameter>().FirstOrDefault(n => n.Name == "userObjectId")?.Value);
                return _facade.Object;
            }).As<ISecurityDataFacade>();
            b.RegisterInstance(authentication.Object).As<IAuthenticationContext>();
        });
        return context;
    }

    [Fact]
    public void Login_WithRightPassword_LogsInUntilLogoff()
    {
        using var context = CreateContext();
        ISessionInfo loggedIn = null, loggedOff = null;
        context.UserLoggedIn += (_, e) => loggedIn = e.Info;
        context.UserLoggedOff += (_, e) => loggedOff = e.Info;
        var bob = _users[0];

        var session = context.Login(new NetworkCredential("bob", "secret"));

        Assert.Equal(InvalidCredentialReason.Success, session.SecurityDenialReason);
        Assert.Equal(bob.ObjectId, session.UserObjectId);
        Assert.Equal(InstanceId, session.SecurityInstanceId);
        // CurrentUser is the very object from the facade's user list.
        Assert.Same(bob, context.CurrentUser);
        Assert.Same(session, loggedIn);

        context.Logoff();

        Assert.Null(context.CurrentUser);
        // After logoff, SessionInfo is still present but its user id is Guid.Empty.
        Assert.Equal(Guid.Empty, context.SessionInfo.UserObjectId);
        // The logoff event passes the session that ended.
        Assert.Same(session, loggedOff);
    }

    [Fact]
    public void Logoff_LeavesTheStoreBoundToNoUser_UntilTheNextLogin()
    {
        using var context = CreateContext();
        var bob = _users[0];
        context.Login(new NetworkCredential("bob", "secret"));
        Assert.NotEmpty(context.AllUsers);
        context.Logoff();

        Assert.NotNull(context.SecurityDataFacade);
        // Logoff resolves a facade bound to no user instead of leaving none.
        Assert.Null(_facadeUsers.Last());

        context.Login(new NetworkCredential("bob", "secret"));
        Assert.NotNull(context.SecurityDataFacade);
        // The next login resolves the facade again, this time bound to the user who logged in.
        Assert.Equal(bob.ObjectId, _facadeUsers.Last());
    }

    [Theory]
    [InlineData("bob", "wrong", InvalidCredentialReason.InvalidCredentials)]
    [InlineData("locked", "secret", InvalidCredentialReason.UserLocked)]
    [InlineData("retired", "secret", InvalidCredentialReason.UserRetired)]
    [InlineData("nobody", "secret", InvalidCredentialReason.UserUnknown)]
    public async Task Login_IsRefused(string name, string password, InvalidCredentialReason reason)
    {
        using var context = CreateContext();

        // Sync and async login must give the same refusal reason, and neither may leave a user
        // logged in.
        Assert.Equal(reason, context.Login(new NetworkCredential(name, password)).SecurityDenialReason);
        Assert.Null(context.CurrentUser);
        Assert.Equal(reason, (await context.LoginAsync(new NetworkCredential(name, password))).SecurityDenialReason);
        Assert.Null(context.CurrentUser);
    }

    [Fact]
    public async Task LoginAsync_LogsInWithRightPassword_AndStopsWhenCancelled()
    {
        using var context = CreateContext();

        // A token cancelled before the call gives UserCanceled even with the right password.
        var cancelled = await context.LoginAsync(new NetworkCredential("bob", "secret"), new CancellationToken(true));
        Assert.Equal(InvalidCredentialReason.UserCanceled, cancelled.SecurityDenialReason);
        Assert.Null(context.CurrentUser);

        var session = await context.LoginAsync(new NetworkCredential("bob", "secret"));
        Assert.Equal(InvalidCredentialReason.Success, session.SecurityDenialReason);
        Assert.Same(_users[0], context.CurrentUser);
    }

    [Fact]
    public void ValidateAccess_AsksTheStoreForTheLoggedInUserOnly()
    {
        var reference = Guid.NewGuid();
        var bob = _users[0];
        // Only this exact user, reference and mode return true; any other call gets Moq's default
        // of false.
        _facade.Setup(f => f.ValidateAccessForUser(bob.ObjectId, reference, AccessMode.Read)).Returns(true);
        using var context = CreateContext();

        // Before login the check is false without the facade being asked at all.
        Assert.False(context.ValidateAccess(reference, AccessMode.Read));
        _facade.Verify(f => f.ValidateAccessForUser(It.IsAny<Guid>(), It.IsAny<Guid>(), It.IsAny<AccessMode>()), Times.Never);

        context.Login(new NetworkCredential("bob", "secret"));

        Assert.True(context.ValidateAccess(reference, AccessMode.Read));
        // Delete is not set up, so the facade answers false.
        Assert.False(context.ValidateAccess(reference, AccessMode.Delete));
    }

    [Fact]
    public void Contexts_ShareTheRegisteredPermissionCache()
    {
        using var first = CreateContext();
        using var second = CreateContext();

        // After contexts are created, IPermission2 is registered in the cache of the root scope
        // that they share.
        Assert.True(ComponentFactory.CurrentScope.Resolve<IBraraVioCache>().IsRegistered(typeof(IPermission2)));
    }

    [Fact]
    public void Factory_CreatesTheContextThatTheOdbxFileDescribes()
    {
        var path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".odbx");
        // A minimal odbx document: the securityContext element under data names the sql provider
        // and both connection strings.
        File.WriteAllText(path, "<?xml version=\"1.0\"?><braraVio><data><securityContext provider=\"sql\" " +
                                "connectionString=\"Data Source=sec\" authConnectionString=\"Data Source=auth\"/></data></braraVio>");
        try
        {
            using var context = SecurityContextFactory.CreateFromFile(path, ComponentFactory.CurrentScope.BeginLifetimeScope(), false);

            // The factory takes connectionString and authConnectionString from the file into the
            // context's two properties.
            Assert.Equal("Data Source=sec", context.ConnectionString);
            Assert.Equal("Data Source=auth", context.AuthenticationConnectionString);
        }
        finally
        {
            // Deleted in finally, so a failed assert does not leave the file behind.
            File.Delete(path);
        }
    }
}
