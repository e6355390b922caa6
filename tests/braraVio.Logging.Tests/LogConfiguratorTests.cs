/*
 * Checks the log configurator that the container hands out once ConfiguratorsInstaller is
 * installed. One test writes a log4net XML file with a file appender, configures from it and
 * expects an INFO message in the log file, even after a second call names another file. The other
 * test expects a freshly created repository to stay unconfigured when the config file does not
 * exist.
 */
using System.IO;
using braraVio.DependencyInversion.Container;
using braraVio.Logging.Configurators;
using braraVio.Logging.Installers;
using log4net;
using Xunit;

namespace braraVio.Logging.Tests;

public class LogConfiguratorTests
{
    /// <summary>
    /// Each call builds a new container, so the tests share no configurator instance. The service
    /// is looked up by the string key "ILogConfigurator", and the cast throws if the container
    /// returns another type.
    /// </summary>
    private static ILogConfigurator Configurator()
        => (ILogConfigurator)new BraraVioContainer().Install(new ConfiguratorsInstaller()).Resolve("ILogConfigurator");

    [Fact]
    public void ConfigureLog_ConfiguresLog4NetOnceFromTheXmlFile()
    {
        using var temp = new TempFolder();
        string logFile = Path.Combine(temp.Path, "app.log");
        string configFile = Path.Combine(temp.Path, "log4net.config");
        // The log file path is put into the appender's value attribute. MinimalLock opens and
        // closes the file for each write, so the test can read the file afterwards.
        File.WriteAllText(configFile, $@"<log4net>
  <appender name=""file"" type=""log4net.Appender.FileAppender"">
    <file value=""{logFile}"" />
    <lockingModel type=""log4net.Appender.FileAppender+MinimalLock"" />
    <layout type=""log4net.Layout.PatternLayout""><conversionPattern value=""%level %logger %message%newline"" /></layout>
  </appender>
  <root><level value=""INFO"" /><appender-ref ref=""file"" /></root>
</log4net>");
        ILog log = LogManager.GetLogger(typeof(LogConfiguratorTests));
        ILogConfigurator configurator = Configurator();

        configurator.ConfigureLog(log, configFile);
        log.Info("configured from xml");
        // Already configured: a second file is not read.
        configurator.ConfigureLog(log, Path.Combine(temp.Path, "other.config"));
        // Shutting down the test assembly's repository closes the file appender, so the message is
        // on disk before the file is read.
        LogManager.GetRepository(typeof(LogConfiguratorTests).Assembly).Shutdown();

        // The pattern "%level %logger %message" gives the level, the logger name taken from the
        // type's full name, and the message text.
        Assert.Contains("INFO braraVio.Logging.Tests.LogConfiguratorTests configured from xml", File.ReadAllText(logFile));
    }

    [Fact]
    public void ConfigureLog_MissingFile_LeavesTheRepositoryUnconfigured()
    {
        // A repository with a random name keeps this test apart from the assembly's repository,
        // which the other test configures.
        var repository = LogManager.CreateRepository(System.Guid.NewGuid().ToString("N"));
        ILog log = LogManager.GetLogger(repository.Name, "test");

        Configurator().ConfigureLog(log, Path.Combine(Path.GetTempPath(), "missing-" + System.Guid.NewGuid() + ".config"));

        Assert.False(repository.Configured);
    }
}
