/*
 * Builds the logging services from the installer chain and checks file logging against a
 * configuration written into a temporary base directory. One test logs to a path that holds an
 * environment variable and checks the line format and exception text. One turns file logging off,
 * and one has no configuration file and checks the defaults and which instances are shared.
 */
using System;
using System.IO;
using braraVio.Logging.Contracts.Models.Config;
using braraVio.Logging.Contracts.Services.Providers;
using braraVio.Logging.Installers;
using braraVio.Logging.Models.Installers;
using braraVio.Logging.Services.Installers;
using braraVio.Logging.Shared.Extensions;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Logging;
using Xunit;

namespace braraVio.Logging.Tests;

public class FileLoggingTests
{
    /// <summary>
    /// Registered as the IAppConfig singleton that GetAppConfig hands back, as the last test
    /// checks.
    /// </summary>
    public class TestAppConfig : IAppConfig
    {
        public ILoggingSection Logging { get; set; }
    }

    /// <summary>The installer chain the launcher's IoC runs, around the program's own config class.</summary>
    private static ServiceProvider Build(string baseDirectory)
        => new ServiceCollection()
           .FactoriesInstall()
           .DTosInstall("orgLauncher", "1.2.3")
           .ConfigsInstall()
           .AddSingleton<IAppConfig, TestAppConfig>()
           .ProvidersInstall<IAppConfig>(baseDirectory)
           .FileCoresInstall()
           .LoggingProvidersInstall()
           .BuildServiceProvider();

    /// <summary>
    /// Writes Files/configurations.json under the base directory given to ProvidersInstall.
    /// </summary>
    private static void WriteConfig(string baseDirectory, string json)
    {
        Directory.CreateDirectory(Path.Combine(baseDirectory, "Files"));
        File.WriteAllText(Path.Combine(baseDirectory, "Files", "configurations.json"), json);
    }

    [Fact]
    public void LogInfoAndLogException_WriteToTheConfiguredFile()
    {
        using var temp = new TempFolder();
        // The JSON path uses %BRARAVIO_LOG_TEST%, which must expand to this temp folder.
        Environment.SetEnvironmentVariable("BRARAVIO_LOG_TEST", temp.Path);
        WriteConfig(temp.Path, @"{ ""Logging"": { ""File"": { ""Enabled"": true, ""Path"": ""%BRARAVIO_LOG_TEST%/logs/launcher.log"" } } }");

        using (var provider = Build(temp.Path))
        {
            // The configuration is loaded before the logger is resolved and the file options are
            // read.
            provider.GetRequiredService<IJsonConfigurations<IAppConfig>>().GetAppConfig();
            var logger = provider.GetRequiredService<ILogger<FileLoggingTests>>();

            logger.LogInfo("=== gestartet ===");
            logger.LogException("Fehler", new InvalidOperationException("kaputt"), "Run");

            string path = provider.GetRequiredService<ILogFileOptions>().Path;
            // The JSON path uses forward slashes, so separators are normalised before comparing
            // with the expanded path.
            Assert.Equal(Path.Combine(temp.Path, "logs", "launcher.log"), path.Replace('/', Path.DirectorySeparatorChar));
            string[] lines = File.ReadAllLines(path);
            // Each line carries the level, the name and version given to DTosInstall, the logger
            // category and a member name: the test method for LogInfo, and the explicit "Run" for
            // LogException.
            Assert.Contains(lines, l => l.Contains("[Information] [orgLauncher 1.2.3] braraVio.Logging.Tests.FileLoggingTests [LogInfoAndLogException_WriteToTheConfiguredFile] === gestartet ==="));
            Assert.Contains(lines, l => l.Contains("[Error] [orgLauncher 1.2.3] braraVio.Logging.Tests.FileLoggingTests [Run] Fehler"));
            Assert.Contains(lines, l => l.Contains("System.InvalidOperationException: kaputt"));
        }
    }

    [Fact]
    public void DisabledFile_WritesNothing()
    {
        using var temp = new TempFolder();
        string logFile = Path.Combine(temp.Path, "off.log");
        // Backslashes are doubled so a Windows path stays valid JSON.
        WriteConfig(temp.Path, $@"{{ ""Logging"": {{ ""File"": {{ ""Enabled"": false, ""Path"": ""{logFile.Replace("\\", "\\\\")}"" }} }} }}");

        using var provider = Build(temp.Path);
        provider.GetRequiredService<ILogger<FileLoggingTests>>().LogInfo("nicht schreiben");

        Assert.False(provider.GetRequiredService<ILogFileOptions>().Enabled);
        Assert.False(File.Exists(logFile));
    }

    [Fact]
    public void NoConfigurationFile_GivesTheDefaultSection()
    {
        using var temp = new TempFolder();
        // No WriteConfig call, so there is no configuration file under the base directory.
        using var provider = Build(temp.Path);

        IAppConfig config = provider.GetRequiredService<IJsonConfigurations<IAppConfig>>().GetAppConfig();

        // GetAppConfig returns the registered singleton with file logging enabled by default, and
        // its File section is the same object served as ILogFileOptions.
        Assert.Same(config, provider.GetRequiredService<IAppConfig>());
        Assert.True(config.Logging.File.Enabled);
        Assert.Same(config.Logging.File, provider.GetRequiredService<ILogFileOptions>());
    }
}
