/*
 * Tests the logger that macros write through. The settings give the database path, user, file
 * format and level, and Initialize binds a logger to an add-on and a module. Log files land in a
 * Log folder beside the database. Each file name is the add-on name without spaces, an underscore
 * and the user, with .log for text and .xml for XML.
 */
using System;
using System.IO;
using braraVio.Shared.Logging.Interop;
using Xunit;

public sealed class LoggerTests : IDisposable
{
    private readonly string _dir = Path.Combine(Path.GetTempPath(), "vbalog-" + Guid.NewGuid().ToString("N"));

    public LoggerTests() => Directory.CreateDirectory(_dir);

    public void Dispose() => Directory.Delete(_dir, true);

    private Logger CreateLogger(string addOnName, string format, string level)
    {
        var settings = new InteropLogSettings();
        settings.SetValues(Path.Combine(_dir, "crm.odb"), "ADMIN", format, level);
        var logger = new Logger();
        logger.Initialize(settings, addOnName, "Module1");
        return logger;
    }

    [Fact]
    public void Logger_WritesTheMacrosMessagesFromItsLevelOnToTheNamedLog()
    {
        string addOn = "Text AddOn " + Guid.NewGuid().ToString("N");
        Logger logger = CreateLogger(addOn, "Text", "Info");

        // Below the Info level, so the file ends up with six lines, not seven.
        logger.Debug("Main", "hidden");
        logger.Info("Main", "started");
        logger.Warn("Main", "careful");
        logger.Error("Main", "failed");
        logger.ErrorException("Main", "call failed", 13, "Type mismatch");
        logger.Fatal("Main", "stopped");
        logger.FatalException("Main", "crashed", 91, "Object variable not set");

        // Each line ends with add-on, module and procedure joined by dots, then " - " and the
        // message.
        string prefix = addOn.Replace(" ", "") + ".Module1.Main - ";
        string[] lines = File.ReadAllLines(Path.Combine(_dir, "Log", addOn.Replace(" ", "") + "_ADMIN.log"));
        Assert.False(logger.IsDebugEnabled);
        Assert.Equal(6, lines.Length);
        Assert.Contains("INFO ", lines[0]); Assert.EndsWith(prefix + "started", lines[0]);
        Assert.EndsWith(prefix + "careful", lines[1]);
        Assert.EndsWith(prefix + "failed", lines[2]);
        // The exception variants append two spaces, the VBA error number and its description.
        Assert.EndsWith(prefix + "call failed  VBA ErrorNo: 13 Desc: Type mismatch", lines[3]);
        Assert.Contains("FATAL", lines[4]);
        Assert.EndsWith(prefix + "crashed  VBA ErrorNo: 91 Desc: Object variable not set", lines[5]);
        Assert.False(File.Exists(Path.Combine(_dir, "Log", addOn.Replace(" ", "") + "_ADMIN.xml")));
    }

    [Fact]
    public void Logger_XmlFormatWritesXmlOnly_SecondInitializeKeepsTheFirstOutput()
    {
        string addOn = "XmlAddOn" + Guid.NewGuid().ToString("N");
        Logger first = CreateLogger(addOn, "XML", "Debug");
        // A second logger for the same add-on and user, but with a different format and level.
        Logger second = CreateLogger(addOn, "Text", "Fatal");

        // Written through the second logger, yet it lands in the XML file at Debug, so the first
        // Initialize's output and level stay in force.
        second.Debug("Load", "loaded");

        string xml = File.ReadAllText(Path.Combine(_dir, "Log", addOn + "_ADMIN.xml"));
        Assert.Contains("level=\"DEBUG\"", xml);
        Assert.Contains(addOn + ".Module1.Load - loaded", xml);
        Assert.False(File.Exists(Path.Combine(_dir, "Log", addOn + "_ADMIN.log")));
    }
}
