using System;
using log4net;

namespace braraVio.Preview.Common.Logging
{
    /// <summary>
    /// Writes a log message only when its level is enabled, so the message is built only then.
    /// </summary>
    public static class Logger
    {
        public static void InfoIfEnabled(this ILog log, Func<string> message)
        {
            if (log.IsInfoEnabled)
                log.Info(message());
        }

        public static void DebugIfEnabled(this ILog log, Func<string> message)
        {
            if (log.IsDebugEnabled)
                log.Debug(message());
        }

        public static void ErrorIfEnabled(this ILog log, Func<string> message)
        {
            if (log.IsErrorEnabled)
                log.Error(message());
        }
    }
}
