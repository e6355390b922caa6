/*
 * Resolves the security facade and data contexts from the container with the same arguments their
 * callers pass. It checks that each keeps the connection strings and user id it was handed. The
 * connection strings name no real server. The second test only turns LINQ queries into SQL text
 * with ToSql and checks the table names in them.
 */
using System;
using System.Linq;
using Autofac;
using braraVio.Common.ComponentModel;
using braraVio.Data.SqlProvider.Extensions;
using braraVio.Security.Contracts;
using braraVio.Security.Shared.SqlProvider;
using Xunit;

namespace braraVio.Security.Shared.SqlProvider.Tests;

public class IoCModuleTests
{
    private const string Security = "Data Source=nowhere;Initial Catalog=Security";
    private const string Authentication = "Data Source=nowhere;Initial Catalog=Authentication";

    [Fact]
    public void Module_WiresTheFacadeAndContextsWithTheHandedInConnection()
    {
        // A child of the shared ComponentFactory scope; disposing it at the end releases the
        // contexts resolved from it.
        using var scope = ComponentFactory.CurrentScope.BeginLifetimeScope();
        var user = Guid.NewGuid();

        // As the security context resolves its facade.
        var facade = Assert.IsType<SecurityDataFacade>(scope.Resolve<ISecurityDataFacade>(
            new NamedParameter("connectionString", Security),
            new NamedParameter("authenticationConnectionString", Authentication),
            new NamedParameter("userObjectId", user)));
        // The facade's constructor parameters are matched by name, so each value lands in its own
        // property; renaming a parameter would break this resolve.
        Assert.Equal((Security, Authentication, user), (facade.ConnectionString, facade.AuthenticationConnectionString, facade.UserObjectId));

        // As the facade opens a unit of work.
        using var context = scope.Resolve<SecurityDataContext>(new TypedParameter(typeof(string), Security), new TypedParameter(typeof(Guid), user));
        // TypedParameter matches by type, so the single string and single Guid parameters take the
        // connection string and the user id.
        Assert.Equal((Security, user), (context.ConnectionString, context.CurrentUserObjectId));

        // As the security context checks a password.
        using var authentication = Assert.IsType<AuthenticationDataContext>(
            scope.Resolve<IAuthenticationContext>(new TypedParameter(typeof(string), Authentication)));
        // IAuthenticationContext resolves to AuthenticationDataContext when given only its
        // connection string.
        Assert.Equal(Authentication, authentication.ConnectionString);
    }

    [Fact]
    public void SecurityModel_MapsTheOrgTables()
    {
        using var context = new SecurityDataContext(Security);

        // The entities map to the org schema; only the FROM clause of the generated SQL is
        // checked.
        Assert.Contains("FROM [org].[Users]", context.Users.Where(u => u.Name == "ADMIN").ToSql());
        Assert.Contains("FROM [org].[Permissions]", context.Permissions.Where(p => p.Name == "Administratoren").ToSql());
    }
}
