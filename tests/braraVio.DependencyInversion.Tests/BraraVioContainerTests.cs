/*
 * Tests BraraVioContainer's installer and key registration. Install runs an installer only once
 * per installer type, even across calls and separate instances. Register keeps the first object
 * given for a key. Resolving an unknown key and passing null arguments throw, and an installer
 * that throws is not recorded, so a later Install runs it again.
 */
using System;
using braraVio.DependencyInversion.Container;
using braraVio.DependencyInversion.Registration;
using braraVio.Logging.Configurators;
using braraVio.Logging.Installers;
using Xunit;

namespace braraVio.DependencyInversion.Tests;

public class BraraVioContainerTests
{
    /// <summary>
    /// Counts its runs, throws on request, and registers itself under "counting" so a test can see
    /// which instance was installed.
    /// </summary>
    private sealed class CountingInstaller : IBraraVioInstaller
    {
        public int Runs;
        public bool Fail;

        public void Install(IBraraVioContainer container)
        {
            Runs++;
            if (Fail) throw new InvalidOperationException("install failed");
            container.Register(this, "counting");
        }
    }

    [Fact]
    public void Install_RunsEachInstallerTypeOnce_AndResolvesByKey()
    {
        IBraraVioContainer container = new BraraVioContainer();
        var first = new CountingInstaller();
        var second = new CountingInstaller();

        container.Install(new ConfiguratorsInstaller(), first)
                 .Install(new ConfiguratorsInstaller(), second);

        Assert.IsAssignableFrom<ILogConfigurator>(container.Resolve("ILogConfigurator"));
        Assert.Same(first, container.Resolve("counting"));
        Assert.Equal(1, first.Runs);
        // second is a new instance of a type already installed, so it is skipped: its Runs stays 0
        // and "counting" still resolves to first.
        Assert.Equal(0, second.Runs);
    }

    [Fact]
    public void Resolve_UnknownKey_Throws_AndFirstRegistrationWins()
    {
        IBraraVioContainer container = new BraraVioContainer();
        container.Register("first", "key").Register("second", "key");

        // Registering "second" under the same key leaves "first" in place.
        Assert.Equal("first", container.Resolve("key"));
        Assert.Throws<ArgumentException>(() => container.Resolve("missing"));
        Assert.Throws<ArgumentNullException>(() => container.Register(null, "key"));
        Assert.Throws<ArgumentNullException>(() => container.Install(null));
    }

    [Fact]
    public void Install_InstallerThatThrows_IsNotCachedAndRunsAgain()
    {
        IBraraVioContainer container = new BraraVioContainer();
        var installer = new CountingInstaller { Fail = true };

        Assert.Throws<InvalidOperationException>(() => container.Install(installer));
        installer.Fail = false;
        container.Install(installer);

        // One failed run plus one successful run gives 2, and the successful run's registration is
        // the one resolved.
        Assert.Equal(2, installer.Runs);
        Assert.Same(installer, container.Resolve("counting"));
    }
}
