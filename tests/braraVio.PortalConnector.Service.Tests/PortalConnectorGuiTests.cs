using System;
using System.ServiceProcess;
using System.Threading;
using System.Windows;
using Autofac;
using braraVio.PortalConnector;
using braraVio.PortalConnector.Properties;
using braraVio.PortalConnector.ViewModel;
using Xunit;

// 090's portal settings and service buttons, below the window. Mono has no WPF: the view model runs on the
// WPF stand-ins (their dispatcher runs the work at once). The application is the GUI's as its view models
// see it (IPortalConnectorApp) with App.ConfigureIoC's view model; it holds no connector: the GUI reaches 089
// through a duplex channel, which Mono lacks. No Windows service runs here (Mono's ServiceController has none).
public sealed class PortalConnectorGuiTests : IDisposable
{
    private sealed class PortalApp : Application, IPortalConnectorApp
    {
        public IContainer Container { get; set; }
        public bool IsInsightEnabled { get; set; }
    }

    private readonly MainViewModel _vm;

    public PortalConnectorGuiTests()
    {
        if (Application.Current == null)
        {
            var builder = new ContainerBuilder();
            builder.RegisterType<MainViewModel>();
            new PortalApp { Container = builder.Build() };
        }
        _vm = ((IPortalConnectorApp)Application.Current).Container.Resolve<MainViewModel>();
    }

    public void Dispose() => _vm.Dispose();

    [Fact]
    public void PortalSettings_AreTestedOnlyWhenChangedAndWellFormed_AndSavedOnlyAfterATestThatPassed()
    {
        _vm.CustomerId = "1234567";
        _vm.AuthenticationToken = "kein Token";
        Assert.False(_vm.TestAuthenticationCommand.CanExecute(null));
        Assert.False(_vm.ConnectCommand.CanExecute(null));

        _vm.CustomerId = "12345678";
        Assert.True(_vm.TestAuthenticationCommand.CanExecute(null));
        Assert.False(_vm.ConnectCommand.CanExecute(null));
        _vm.AuthenticationToken = Guid.NewGuid().ToString();
        Assert.True(_vm.ConnectCommand.CanExecute(null));

        // No service answers: the test fails with the reason, and saving stays off.
        _vm.TestAuthenticationCommand.Execute(null);
        Assert.StartsWith(Resources.Message_Failed + Environment.NewLine, _vm.Messages);
        Assert.True(_vm.Messages.Length > (Resources.Message_Failed + Environment.NewLine).Length);
        Assert.False(_vm.SaveSettingsCommand.CanExecute(null));
    }

    [Fact]
    public void ServiceButtons_OfferStartForAServiceThatIsNotRunning_AndReportAStartThatFails()
    {
        var service = _vm.ServiceViewModel;
        Assert.Equal(ServiceControllerStatus.Stopped, service.Status);
        Assert.True(service.StartServiceCommand.CanExecute(null));
        Assert.False(service.StopServiceCommand.CanExecute(null));
        Assert.False(service.RestartServiceCommand.CanExecute(null));

        service.StartServiceCommand.Execute(null);

        Assert.True(SpinWait.SpinUntil(() => _vm.Messages?.StartsWith(Resources.Message_FailedStartService + "\n") == true, 10000), _vm.Messages);
    }

    [Fact]
    public void LockingAnEntry_IsOfferedOnlyWithASelectedInstance()
    {
        Assert.Null(_vm.SelectedOrgDbInstance);
        Assert.False(_vm.LockOrgDbEntry.CanExecute(true));
    }
}
