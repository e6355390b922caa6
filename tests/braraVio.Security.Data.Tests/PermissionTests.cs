/*
 * Tests Permission.Clone: the clone takes over the source's values but not its change state, and
 * later edits to the clone's translations and users stay in the clone.
 */
using System;
using braraVio.Security.Data;
using Xunit;

namespace braraVio.Security.Data.Tests;

public class PermissionTests
{
    [Fact]
    public void Clone_KeepsTheSourcesPendingChangesAndStartsUnchanged()
    {
        // IsEntryTracked is set first so that the Comment change after it counts as a
        // modification.
        var permission = new Permission(Guid.NewGuid(), "Vertrieb") { IsEntryTracked = true };
        permission.Comment = "Außendienst";

        var clone = (Permission)permission.Clone();

        Assert.True(permission.IsModified);
        Assert.False(clone.IsModified);
        Assert.Equal("Außendienst", clone.Comment);
    }

    [Fact]
    public void Clone_GetsItsOwnTranslationsAndUsersThatMarkOnlyTheCloneChanged()
    {
        var permission = new Permission(Guid.NewGuid(), "Vertrieb") { IsEntryTracked = true };
        var clone = (Permission)permission.Clone();

        // Both collections start empty on the source, so any entry showing up there would mean the
        // two objects share them.
        clone.AddTranslation("de-DE", "Vertrieb Süd");
        clone.PermissionUserInstances.Add(new User());

        Assert.Empty(permission.Translations);
        Assert.Empty(permission.PermissionUserInstances);
        Assert.False(permission.IsModified);
        Assert.True(clone.IsModified);
    }
}
