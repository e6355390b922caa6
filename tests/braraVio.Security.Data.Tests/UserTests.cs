/*
 * Tests how User.IsAdministrator follows from the names of the permissions a user holds, and that
 * a user with no permissions is not an administrator.
 */
using System;
using braraVio.Security.Data;
using Xunit;

namespace braraVio.Security.Data.Tests;

public class UserTests
{
    private static User UserHolding(string permissionName)
    {
        var user = new User(Guid.NewGuid(), "bob", false);
        var permission = new Permission(Guid.NewGuid(), permissionName);
        // PermissionInstance is filled so that the permission's name is reachable from the user
        // through the link.
        user.UserPermissionInstances.Add(new UserPermission(user.ObjectId, permission.ObjectId) { PermissionInstance = permission });
        return user;
    }

    [Fact]
    public void IsAdministrator_WhenHoldingTheAdministratorsPermission()
    {
        Assert.True(UserHolding("Administratoren").IsAdministrator);
        // The name comparison ignores case.
        Assert.True(UserHolding("ADMINISTRATOREN").IsAdministrator);
        Assert.False(UserHolding("Benutzer").IsAdministrator);
        Assert.False(new User().IsAdministrator);
    }

    [Fact]
    public void IsAdministrator_AfterAssigningAPermissionByItsId()
    {
        var user = new User(Guid.NewGuid(), "bob", false);
        // Assigning only a random permission id does not make the user an administrator.
        user.AssignPermission(Guid.NewGuid());

        Assert.False(user.IsAdministrator);
    }
}
