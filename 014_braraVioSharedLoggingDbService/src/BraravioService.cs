/*
 * Reads and writes logging settings stored as properties of a braraVio database. Add-ons are
 * discovered from database-wide properties, while each add-on's log level and the log file format
 * are stored per current user in private properties. Every read goes through GetProperty, which
 * falls back to a default (Warn, Text) when a property is missing or is not a string. Values are
 * converted between stored strings and typed values by LevelConverter and LogFileFormatConverter.
 */
using System;
using System.Collections.Generic;
using log4net.Core;
using braraVio.Interop.DbServer;
using braraVio.Shared.Logging.Model;

namespace braraVio.Shared.Logging.DbService
{
    public class BraravioService
    {
        private const string TitleSuffix = "_name";
        private const string LogLevelSuffix = "_loglevel";
        private const string LoggerNameSuffix = "_loggername";
        private const string VersionSuffix = "_version";

        private const string LogFileFormatProp = "LogFileFormat";

        private Database _db;
        /// <summary>
        /// Fallback when an add-on has no stored level or no add-on matches a logger name; it is
        /// also written out through LevelConverter.ConvertToString, so it must be one of the six
        /// levels that method names.
        /// </summary>
        private Level _defaultLogLevel = Level.Warn;
        private LogFileFormat _defaultLogFileFormat = LogFileFormat.Text;

        public BraravioService(Database db)
        {
            _db = db;
        }

        public List<AddOn> GetAddOns()
        {
            List<AddOn> results = new List<AddOn>();
            foreach (Property prop in _db.Properties)
            {
                // Each database property whose name ends in "_version", ignoring case, marks one
                // add-on; e.g. "Foo_Version" yields id "Foo", whose title and logger name default
                // to "Foo" unless "Foo_name" or "Foo_loggername" exist.
                if (prop.Name.ToLower().EndsWith(VersionSuffix))
                {
                    string id = prop.Name.Substring(0, prop.Name.Length - VersionSuffix.Length);
                    string title = GetDatabaseProperty(id + TitleSuffix, id);
                    string loggerName = GetDatabaseProperty(id + LoggerNameSuffix, id);
                    string defaultLogLevelString = LevelConverter.ConvertToString(_defaultLogLevel);
                    // The level is per user; a missing, non-string or unrecognised stored value
                    // ends up as Warn.
                    Level logLevel = LevelConverter.ConvertToLevel(GetPrivateUserProperty(id + LogLevelSuffix, defaultLogLevelString));
                    results.Add(new AddOn(id, title, loggerName, logLevel));
                }
            }
            return results;
        }

        public bool TryToGetPresetAddOnLogLevel(string addOnName, out Level logLevel)
        {
            // Rebuilds the whole add-on list on every call; the first add-on whose logger name
            // matches ignoring case wins.
            foreach (AddOn addOn in GetAddOns())
            {
                if(addOn.LoggerName.ToLower() == addOnName.ToLower())
                {
                    logLevel = addOn.LogLevel;
                    return true;
                }
            }
            logLevel = _defaultLogLevel;
            return false;
        }

        public void SaveLogLevel(AddOn addOn)
        {
            SavePrivateUserProperty(addOn.Name + LogLevelSuffix, LevelConverter.ConvertToString(addOn.LogLevel));
            // Set only after the write returns, so SavedLogLevel tracks what is actually stored.
            addOn.SavedLogLevel = addOn.LogLevel;
        }

        public LogFileFormat GetLogFileFormat()
        {
            return LogFileFormatConverter.ConvertToLogFileFormat(GetPrivateUserProperty(LogFileFormatProp, LogFileFormatConverter.ConvertToString(_defaultLogFileFormat)));
        }

        public void SaveLogFileFormat(LogFileFormat format)
        {
            SavePrivateUserProperty(LogFileFormatProp, LogFileFormatConverter.ConvertToString(format));
        }

        #region Get / Set Properties

        private string GetDatabaseProperty(string name, string defaultValue)
        {
            return GetProperty<string>(_db.Properties, name, defaultValue);
        }

        private string GetPrivateUserProperty(string name, string defaultValue)
        {
            return GetProperty<string>(_db.Users.CurrentUser.PrivateProperties, name, defaultValue);
        }

        private T GetProperty<T>(Properties properties, string name, T defaultValue)
        {
            // A property that exists but holds a value not of type T yields the default, exactly
            // like a missing one.
            if (properties.IsItem(name))
            {
                if (properties[name].Value is T)
                    return (T)properties[name].Value;
                return defaultValue;
            }
            return defaultValue;
        }

        private void SavePrivateUserProperty(string name, string value)
        {
            Properties properties = _db.Users.CurrentUser.PrivateProperties;
            // Updates the value when the property exists and creates it otherwise, so repeated
            // saves overwrite rather than create again.
            if (properties.IsItem(name))
                properties[name].Value = value;
            else
                properties.Create(name, value);
        }

        #endregion
    }
}
