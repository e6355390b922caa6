/*
 * Models one add-on's logging entry. It has a title used for display and sorting, a logger name,
 * and a current log level that is compared against a saved level so callers can tell when there is
 * an unsaved change.
 */
using log4net.Core; // needed for Level
using System;       // needed for IComparable

namespace braraVio.Shared.Logging.Model
{

    #region AddOn
    public class AddOn : IComparable<AddOn>
    {
        #region constructor
        public AddOn(string name, string title, string loggerName, Level logLevel)
        {
            Name = name;
            Title = title;
            LoggerName = loggerName;
            LogLevel = logLevel;
            // This is assigned after LogLevel so the dirty flag ends up false, because the
            // SavedLogLevel setter compares against the level that was just stored.
            SavedLogLevel = LogLevel;
            LogLevelIsDirty = false;
        }
        #endregion

        #region property LogLevel
        private Level _logLevel;

        public Level LogLevel
        {
            get { return _logLevel; }
            set
            {
                _logLevel = value;
                // The dirty flag tracks any difference from the saved level. For example, with
                // Info saved, setting Debug gives true and setting Info again gives false. A null
                // level throws here.
                LogLevelIsDirty = !(_logLevel.Equals(SavedLogLevel));
            }
        }
        #endregion

        #region property SavedLogLevel
        private Level _savedLogLevel;

        public Level SavedLogLevel
        {
            get { return _savedLogLevel; }
            set
            {
                _savedLogLevel = value;
                LogLevelIsDirty = !(_logLevel.Equals(SavedLogLevel));
            }
        }
        #endregion

        public string LoggerName  { get; private set; }

        public bool LogLevelIsDirty { get; private set; }

        public string Name  { get; private set; }

        public string Title { get; private set; }

        #region methods ToString, CompareTo
        public override string ToString() 
        {
            return Title;
        }

        public int CompareTo(AddOn other)
        {
            return Title.CompareTo(other.Title);
        }
        #endregion
    }
    #endregion

}
