/*
 * Tests the legacy data server resolved from the component container: opening a database file with
 * a user and a secure password, logging in against a configured path, and reading a property.
 * HostModule adds the cache registrations beside the module listed in app.config. LegacyDatabase
 * throws InvalidOperationException before an Open succeeds and after Close.
 */
using System.IO;
using System.Net;
using System.Security.Authentication;
using Autofac;
using braraVio.Common.Cache;
using braraVio.Common.ComponentModel;
using braraVio.Core.Interop.Contracts;
using braraVio.Core.Parser.Contracts;
using Xunit;

namespace braraVio.Core.Interop.Tests;

/// <summary>
/// What the host program registers beside 099's module (listed in app.config): the shared cache.
/// </summary>
public class HostModule : Autofac.Module
{
    protected override void Load(ContainerBuilder builder)
    {
        // SingleInstance gives every resolution the same cache, while each request for a
        // CacheDescriptor gets a new one.
        builder.RegisterType<BraraVioCache>().As<IBraraVioCache>().SingleInstance();
        builder.RegisterType<CacheDescriptor>().As<ICacheDescriptor>();
    }
}

public class DataServerProxyTests
{
    private static readonly string OdbFile = Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "crm.odb");

    private static ILegacyDataServer NewServer(string odbPath = null) =>
        ComponentFactory.CurrentScope.Resolve<ILegacyDataServer>(new NamedParameter("odbPath", odbPath));

    [Fact]
    public void Open_stand_in_file_answers_from_it_and_evaluates_a_parser_request()
    {
        using var server = NewServer();
        // NetworkCredential is used only to turn the plain text into a SecureString.
        var database = server.Open(OdbFile, "ADMIN", new NetworkCredential("", "secret").SecurePassword);

        Assert.Same(database, server.LegacyDatabase);
        Assert.Equal("Data Source=crm.odb", database.ConnectionStringNoProvider);
        Assert.Equal("ADMIN", database.LegacyDatabaseInstance.Users.CurrentUser.Name);

        // The parser comes from the open database through the container, as IoCModule registers it.
        using var request = database.Parser.CreateRequest("Address.Name");
        Assert.Equal("Smith", request.Evaluate());

        server.Close();
        Assert.Throws<System.InvalidOperationException>(() => server.LegacyDatabase);
    }

    [Fact]
    public void Open_refuses_a_wrong_password_with_its_invalid_credential_error()
    {
        using var server = NewServer();
        // A wrong password throws InvalidCredentialException and leaves no database open.
        Assert.Throws<InvalidCredentialException>(() =>
            server.Open(OdbFile, "ADMIN", new NetworkCredential("", "wrong").SecurePassword));
        Assert.Throws<System.InvalidOperationException>(() => server.LegacyDatabase);
    }

    [Fact]
    public void Login_opens_the_configured_path_and_refuses_without_one()
    {
        using var server = NewServer(OdbFile);
        server.Login("ADMIN", new NetworkCredential("", "secret").SecurePassword);
        // Login opens the configured file and exposes the logged-in user's object id.
        Assert.Equal(new System.Guid("0B7E4C2A-95D1-4F63-8A2E-6C7D1B3F9E40"), server.CurrentUserObjectId);

        using var unconfigured = NewServer("");
        Assert.Throws<System.InvalidOperationException>(() =>
            unconfigured.Login("ADMIN", new NetworkCredential("", "secret").SecurePassword));
    }

    [Fact]
    public void GetProperty_answers_a_property_of_the_file_as_the_exporters_read_it()
    {
        using var server = NewServer();
        var database = server.Open(Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "properties.odb"), "KASSE",
            new NetworkCredential("", "taler9").SecurePassword);

        // 065's UserExporter casts what AsDataProperty makes to 058's DataProperty.
        var property = (braraVio.Data.Shared.DataProperty)database.GetProperty("Filialen");

        // The tuple checks name and boxed value in one assertion, so the value must be the int 3,
        // not a string.
        Assert.Equal(("Filialen", (object)3), (property.Name, property.Value));
    }
}
