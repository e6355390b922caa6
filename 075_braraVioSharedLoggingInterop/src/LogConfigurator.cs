/*
 * Sets up, once per add-on key, a dedicated log4net logger that writes text and/or XML files to a
 * Log folder beside the database that the settings name; a case-insensitive set, guarded by one
 * lock, records which add-ons are done.
 */
using braraVio.Shared.Logging.Model;
using log4net;
using log4net.Appender;
using log4net.Core;
using log4net.Layout;
using System;
using System.Collections.Generic;
using System.IO;

namespace braraVio.Shared.Logging.Interop
{
    /// <summary>
    /// Configures the log4net output of a VBA add-on once: the add-on's logger gets the level of the
    /// settings and writes to the log file beside the database that the settings name,
    /// "&lt;database folder&gt;\Log\&lt;AddOn&gt;_&lt;user&gt;.log" (text) and/or ".xml" (XML).
    /// </summary>
    public static class LogConfigurator
    {
        /// <summary>
        /// Keys compare case-insensitively, so "Mail" and "mail" share one setup.
        /// </summary>
        private static readonly HashSet<string> _configuredAddOns = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

        public static bool IsOutputInitialized(string addOn)
        {
            lock (_configuredAddOns) return _configuredAddOns.Contains(addOn);
        }

        public static void ConfigureVbaOutput(LogSettings settings, string addOnName, string addOn)
        {
            lock (_configuredAddOns)
            {
                // A repeated call returns here, so later settings for the same add-on are ignored
                // and no second set of appenders is added.
                if (_configuredAddOns.Contains(addOn)) return;

                var logger = (log4net.Repository.Hierarchy.Logger)LogManager.GetLogger(addOn).Logger;
                logger.Level = settings.AddOnLogLevel;
                // Keeps the add-on's events out of the appenders of ancestor loggers such as the
                // root.
                logger.Additivity = false;
                // E.g. DbFileName C:\Data\org.odb, add-on Mail and user admin give
                // C:\Data\Log\Mail_admin, to which .log or .xml is appended.
                string basePath = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(settings.DbFileName)), "Log", addOn + "_" + settings.DbUserName);
                // Text is skipped only for Xml and XML only for Text, so any other LogFileType
                // writes both files.
                if (settings.LogFileType != LogFileFormat.Xml)
                    logger.AddAppender(CreateAppender(addOnName + " (Text)", basePath + ".log", new PatternLayout("%date [%thread] %-5level %logger - %message%newline")));
                if (settings.LogFileType != LogFileFormat.Text)
                    logger.AddAppender(CreateAppender(addOnName + " (XML)", basePath + ".xml", new XmlLayoutSchemaLog4j()));
                logger.Hierarchy.Configured = true;
                _configuredAddOns.Add(addOn);
            }
        }

        private static IAppender CreateAppender(string name, string file, LayoutSkeleton layout)
        {
            layout.ActivateOptions();
            // MinimalLock opens the file only while writing, so other processes can share it.
            var appender = new FileAppender { Name = name, File = file, AppendToFile = true, Layout = layout, LockingModel = new FileAppender.MinimalLock() };
            appender.ActivateOptions();
            return appender;
        }
    }
}
