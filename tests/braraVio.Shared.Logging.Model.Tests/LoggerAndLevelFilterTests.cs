/*
 * Tests LoggerAndLevelFilter: an event is accepted only at exactly the level to match and from a
 * logger under the name to match; every other event shown is denied.
 */
using braraVio.Shared.Logging.Model;
using log4net.Core;
using log4net.Filter;
using Xunit;

namespace braraVio.Shared.Logging.Model.Tests;

public class LoggerAndLevelFilterTests
{
    private static LoggingEvent Event(string logger, Level level)
        => new LoggingEvent(typeof(LoggerAndLevelFilterTests), null, logger, level, "message", null);

    [Fact]
    public void Decide_AcceptsOnlyTheLevelFromLoggersUnderTheName()
    {
        var filter = new LoggerAndLevelFilter { LevelToMatch = Level.Warn, LoggerToMatch = "braraVio.Phone" };

        Assert.Equal(FilterDecision.Accept, filter.Decide(Event("braraVio.Phone.Dialer", Level.Warn)));
        // Error is above Warn yet denied, so the level must match exactly and is not a threshold.
        Assert.Equal(FilterDecision.Deny, filter.Decide(Event("braraVio.Phone.Dialer", Level.Error)));
        Assert.Equal(FilterDecision.Deny, filter.Decide(Event("braraVio.Phone.Dialer", Level.Info)));
        // The logger name decides as well: a Warn event from a logger outside braraVio.Phone is
        // denied.
        Assert.Equal(FilterDecision.Deny, filter.Decide(Event("braraVio.Mail", Level.Warn)));
    }
}
