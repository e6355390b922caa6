/*
 * Extension methods that get log4net loggers by type and add level-checked logging with optional
 * format arguments. Each logging method returns at once when the logger is null or its level is
 * disabled, so no formatting work is done then. Without arguments the message is passed through
 * unformatted. With arguments, the plain overloads use log4net's Format methods, and the exception
 * overloads build the text with string.Format before passing the exception on.
 */
using System;
using System.Diagnostics;
using log4net;

using braraVio.Common.Properties;

namespace braraVio.Common.Diagnostics
{
    public static class LoggerExtensions
    {
        /// <summary>
        /// Called on a Type value, this overload wins over the object one as the more specific
        /// match.
        /// </summary>
        public static ILog Logger(this Type self) => LogManager.GetLogger(self);

        /// <summary>
        /// This uses the runtime type, so a derived instance logs under the derived class. A null
        /// self throws NullReferenceException from GetType.
        /// </summary>
        public static ILog Logger(this object self) => LogManager.GetLogger(self.GetType());

        /// <summary>
        /// ILog's own Debug(object) instance method beats this extension when only a message is
        /// given, so a call like logger.Debug("text") bypasses it.
        /// </summary>
        public static void Debug(this ILog logger, string message, params object[] args)
        {
            if (logger == null || !logger.IsDebugEnabled)
            {
                return;
            }

            // For example, Debug("Loaded {0}") with no arguments logs the literal braces, while
            // Debug("Loaded {0}", 3) logs "Loaded 3".
            if (args == null || args.Length == 0)
            {
                logger.Debug(message);
                return;
            }

            logger.DebugFormat(message, args);
        }

        public static void Debug(this ILog logger, Exception ex, string message, params object[] args)
        {
            if (logger == null || !logger.IsDebugEnabled)
            {
                return;
            }

            if (args == null || args.Length == 0)
            {
                logger.Debug(message, ex);
                return;
            }

            // ILog has no format method that takes an exception, so the text is formatted here. A
            // placeholder index beyond the given arguments makes string.Format throw
            // FormatException.
            logger.Debug(string.Format(message, args), ex);
        }

        public static void Error(this ILog logger, string message, params object[] args)
        {
            if (logger == null || !logger.IsErrorEnabled)
            {
                return;
            }

            if (args == null || args.Length == 0)
            {
                logger.Error(message);
                return;
            }

            logger.ErrorFormat(message, args);
        }

        /// <summary>
        /// This overload follows the same pattern as the Debug exception overload, gated on
        /// IsErrorEnabled.
        /// </summary>
        public static void Error(this ILog logger, Exception ex, string message, params object[] args)
        {
            if (logger == null || !logger.IsErrorEnabled)
            {
                return;
            }

            if (args == null || args.Length == 0)
            {
                logger.Error(message, ex);
                return;
            }

            logger.Error(string.Format(message, args), ex);
        }

        public static void Fatal(this ILog logger, string message, params object[] args)
        {
            if (logger == null || !logger.IsFatalEnabled)
            {
                return;
            }

            if (args == null || args.Length == 0)
            {
                logger.Fatal(message);
                return;
            }

            // FatalFormat receives the raw arguments, and log4net formats them only at this point,
            // after the level check.
            logger.FatalFormat(message, args);
        }

        public static void Fatal(this ILog logger, Exception ex, string message, params object[] args)
        {
            if (logger == null || !logger.IsFatalEnabled)
            {
                return;
            }

            if (args == null || args.Length == 0)
            {
                logger.Fatal(message, ex);
                return;
            }

            logger.Fatal(string.Format(message, args), ex);
        }

        public static void Info(this ILog logger, string message, params object[] args)
        {
            if (logger == null || !logger.IsInfoEnabled)
            {
                return;
            }

            if (args == null || args.Length == 0)
            {
                logger.Info(message);
                return;
            }

            logger.InfoFormat(message, args);
        }

        public static void Info(this ILog logger, Exception ex, string message, params object[] args)
        {
            if (logger == null || !logger.IsInfoEnabled)
            {
                return;
            }

            if (args == null || args.Length == 0)
            {
                logger.Info(message, ex);
                return;
            }

            // As in the other exception overloads, formatting happens before the exception is
            // passed on.
            logger.Info(string.Format(message, args), ex);
        }

        public static void Warn(this ILog logger, string message, params object[] args)
        {
            if (logger == null || !logger.IsWarnEnabled)
            {
                return;
            }

            if (args == null || args.Length == 0)
            {
                logger.Warn(message);
                return;
            }

            logger.WarnFormat(message, args);
        }

        public static void Warn(this ILog logger, Exception ex, string message, params object[] args)
        {
            if (logger == null || !logger.IsWarnEnabled)
            {
                return;
            }

            if (args == null || args.Length == 0)
            {
                logger.Warn(message, ex);
                return;
            }

            // This is the last overload of the set. Every level pairs a message-only overload with
            // an exception overload.
            logger.Warn(string.Format(message, args), ex);
        }
    }
}
