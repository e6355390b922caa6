/*
 * A log4net filter that accepts an event only when its level equals LevelToMatch exactly and its
 * logger name begins with LoggerToMatch. It denies every other event.
 */
using log4net.Core;
using log4net.Filter;

namespace braraVio.Shared.Logging.Model
{
    public class LoggerAndLevelFilter : FilterSkeleton
    {
        public Level LevelToMatch  { get; set; }

        public string LoggerToMatch { get; set; }

        public override FilterDecision Decide(LoggingEvent loggingEvent)
        {
            if ((loggingEvent.Level == LevelToMatch) && (loggingEvent.LoggerName.StartsWith(LoggerToMatch)))
                return FilterDecision.Accept;
            else
                return FilterDecision.Deny;
        
        }
    }
}
