/*
 * Checks ComponentFactory against configuration. The test's app.config lists one IoC module,
 * TestModule, whose Load registers Greeter as IGreeter, so CurrentScope can resolve it. The same
 * scope must hand out one IMessageDispatcher instance both by type and by the name
 * PublicMessageDispatcher. A type nobody registered makes GetService throw
 * ServiceNotRegisteredException naming the type, and HasService return false.
 */
using System.Configuration;

using Autofac;

using braraVio.Common.ComponentModel;
using braraVio.Common.Configuration;
using braraVio.Common.Contracts.Messaging;
using braraVio.Common.Diagnostics;

using Xunit;

namespace braraVio.Common.Tests;

public interface IGreeter
{
    string Greet(string name);
}

public class Greeter : IGreeter
{
    public string Greet(string name) => $"Hello, {name}";
}

/// <summary>
/// Listed in the test's app.config under braraVio/common/iocModules.
/// </summary>
public class TestModule : Module
{
    protected override void Load(ContainerBuilder builder)
    {
        builder.RegisterType<Greeter>().As<IGreeter>();
    }
}

public class ComponentFactoryTests
{
    [Fact]
    public void CurrentScope_LoadsModulesListedInAppConfig()
    {
        // The test host's config is this project's app.config.
        OrgConfigSection section = Assert.IsType<OrgConfigSection>(OrgConfigSection.GetSection());
        // Exactly one module entry is expected in the configuration section.
        Assert.Single(section.IoCModulesCollection);

        ILifetimeScope scope = ComponentFactory.CurrentScope;

        Assert.Equal("Hello, World", scope.Resolve<IGreeter>().Greet("World"));
        // Assert.Same requires the typed and the named registration to give the same instance.
        Assert.Same(scope.Resolve<IMessageDispatcher>(), scope.ResolveNamed<IMessageDispatcher>("PublicMessageDispatcher"));
    }

    /// <summary>
    /// Being private and nested, this type cannot be registered by any module outside this class.
    /// </summary>
    private class NeverRegistered
    {
    }

    [Fact]
    public void GetService_OfUnregisteredService_Throws()
    {
        ServiceNotRegisteredException ex = Assert.Throws<ServiceNotRegisteredException>(() => ComponentFactory.GetService<NeverRegistered>());

        // The exception names the service by its full type name, including the namespace and the
        // enclosing class.
        Assert.Equal(typeof(NeverRegistered).FullName, ex.ServiceName);
        Assert.Contains(typeof(NeverRegistered).FullName!, ex.Message);
        Assert.False(ComponentFactory.HasService<NeverRegistered>());
    }
}
