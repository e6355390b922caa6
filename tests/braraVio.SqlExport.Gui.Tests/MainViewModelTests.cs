using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.SqlExport.Engine;
using braraVio.SqlExport.Gui.ComponentModel;
using braraVio.SqlExport.Gui.ViewModels;
using Xunit;

namespace braraVio.SqlExport.Gui.Tests;

public class MainViewModelTests
{
    private static readonly string OdbFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "gui.odb");

    // The command line strips every "/", so the path is given in its Windows form (MONO_IOMAP maps it).
    private static readonly string OdbArgument = OdbFile.Replace('/', '\\');

    // A SQL Server address where none listens.
    private static string NoSqlServer()
    {
        var listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        int port = ((IPEndPoint)listener.LocalEndpoint).Port;
        listener.Stop();
        return "localhost," + port;
    }

    // The lines for the log window, as the view model queues them. Its timer moves them into LogMessages
    // through Dispatcher.Invoke(Action, DispatcherPriority, CancellationToken), which Mono's WindowsBase
    // lacks: here they are read where they wait.
    private static string WaitForLog(MainViewModel viewModel, string text)
    {
        var queue = (Queue<UserMessageEventArgs>)typeof(MainViewModel).GetField("_messageQueue", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(viewModel);
        string Log() => string.Join(Environment.NewLine, queue.ToArray().Select(args => args.Message));
        DateTime deadline = DateTime.Now.AddSeconds(20);
        while (!Log().Contains(text) && DateTime.Now < deadline)
            Thread.Sleep(50);
        return Log();
    }

    [Fact]
    public void Command_line_sets_the_options_and_tests_the_database()
    {
        var viewModel = new MainViewModel();
        viewModel.Setup(new[]
        {
            "/odbpath=" + OdbArgument, "/odbuser=ADMIN", "/odbuserpassword=secret", "/sqlserver=" + NoSqlServer(),
            "/sqldatabase=crm", "/sqluser=sa", "/sqlpassword=topsecret", "/sqlauthentication", "/exportoption=makeconsistent",
            "/exporttype=index", "/dropsqldatabase", "/autostart", "/autoclose"
        });

        Assert.Equal(OdbArgument, viewModel.OrgDbPath);
        Assert.Equal("ADMIN", viewModel.UserName);
        Assert.Equal("secret", new NetworkCredential("", viewModel.Password).Password);
        Assert.Equal(SqlServerMode.Network, viewModel.TargetSqlServerMode);
        Assert.Equal("crm", viewModel.TargetSqlDatabaseName);
        Assert.Equal("sa", viewModel.TargetSqlUserId);
        Assert.Equal("topsecret", new NetworkCredential("", viewModel.TargetSqlUserPassword).Password);
        Assert.Equal(AuthenticationMode.SqlServer, viewModel.TargetAuthenticationMode);
        Assert.Equal(StructureExportMode.ForceReindex, viewModel.ExportStructureMode);
        Assert.True(viewModel.DropExistingSqlDb && viewModel.AutoStart && viewModel.AutoClose);
        // /autostart tested the database: a file in its own storage is exported from it, whatever
        // /exportoption asked for, and the existing SQL database is dropped.
        Assert.True(viewModel.IsOdbTested);
        Assert.Equal(OrgDbServerMode.SqlCe, viewModel.OrgDbServerMode);
        Assert.Equal(ExportOptionsEnum.ExportFromOdb | ExportOptionsEnum.DeleteExisting, viewModel.ExportOptions);
        // No SQL Server answers here, so the export does not start.
        Assert.False(viewModel.IsTargetSqlTested);
        Assert.False(viewModel.IsRunning);
    }

    [Fact]
    public void Missing_database_path_is_reported_with_the_passwords_masked()
    {
        var viewModel = new MainViewModel();
        viewModel.Setup(new[] { "/odbuser=ADMIN", "/odbuserpassword=secret", "/sqlpassword=topsecret", "/autostart" });

        string log = WaitForLog(viewModel, "/autostart");
        Assert.Contains("Unvollständige oder ungültige Parameter:", log);
        Assert.Contains("/odbuser=ADMIN /odbuserpassword=*** /sqlpassword=*** /autostart", log);
        Assert.DoesNotContain("secret", log);
        Assert.False(viewModel.IsOdbTested);
    }
}
