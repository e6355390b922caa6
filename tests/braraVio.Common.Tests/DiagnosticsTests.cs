/*
 * Tests ProcessHelper.Execute and the Guard extension methods. Execute runs a command with a
 * timeout in milliseconds and reports through a ProcessHelperResult out parameter. Its output,
 * error output and failure are checked. The commands used are echo and sh.
 */
using System;
using System.Threading.Tasks;

using braraVio.Common.Diagnostics;

using Xunit;

namespace braraVio.Common.Tests;

public class DiagnosticsTests
{
    [Fact]
    public void ProcessHelper_RunsCommandAndReturnsItsOutput()
    {
        // The result comes back through the out parameter. Trim removes the newline that echo
        // adds.
        ProcessHelper.Execute("echo", "hello", out ProcessHelperResult result, 10000);

        Assert.False(result.IsFaulted);
        Assert.Equal("hello", result.StandardOutput.Trim());
    }

    [Fact]
    public async Task ProcessHelper_ReadsALargeErrorOutputBesideTheOutput()
    {
        ProcessHelperResult result = null!;
        // The child writes 200000 'e' bytes to standard error and then "done" to standard output,
        // so both streams must be read.
        Task run = Task.Run(() => ProcessHelper.Execute("sh", "-c \"head -c 200000 /dev/zero | tr '\\000' e >&2; echo done\"", out result, 10000));

        // If Execute hangs, the 30-second delay finishes first and this check fails, rather than
        // the test hanging.
        Assert.Same(run, await Task.WhenAny(run, Task.Delay(30000)));
        Assert.Equal("done", result.StandardOutput.Trim());
        // Every one of the 200000 error bytes must arrive.
        Assert.Equal(200000, result.ErrorOutput.Length);
    }

    [Fact]
    public void ProcessHelper_MissingCommand_IsFaulted()
    {
        // A command that cannot be started is reported as faulted with a message, not thrown, and
        // the default timeout is used.
        ProcessHelper.Execute("no-such-command-078", "", out ProcessHelperResult result);

        Assert.True(result.IsFaulted);
        Assert.False(string.IsNullOrEmpty(result.ExceptionMessage));
    }

    [Fact]
    public void Guard_RejectsNullEmptyWrongTypeAndOutOfRange()
    {
        object? none = null;
        ArgumentNullException nullEx = Assert.Throws<ArgumentNullException>(() => none.ArgumentNotNull("arg"));
        Assert.Contains("arg", nullEx.Message);
        // An empty string is refused just as null is.
        Assert.Throws<ArgumentNullException>(() => "".ArgumentNotNull("text"));
        InvalidCastException castEx = Assert.Throws<InvalidCastException>(() => "text".ArgumentIsOfType<Uri>());
        Assert.Contains("System.Uri", castEx.Message);
        // 6 lies outside the inclusive range 1 to 5.
        Assert.Throws<ArgumentOutOfRangeException>(() => 6.ArgumentIsInRange(1, 5));
        // In the exclusive form the bound 5 itself is refused.
        Assert.Throws<ArgumentOutOfRangeException>(() => 5.ArgumentIsInRangeExclusive(1, 5));

        // On success the checks return the value itself, so the value 5 comes back.
        Assert.Equal(5, 5.ArgumentIsInRange(1, 5));
        Assert.Equal("text", "text".ArgumentNotNull("text"));
    }
}
