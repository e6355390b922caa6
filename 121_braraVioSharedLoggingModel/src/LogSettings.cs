/*
 * Holds the database file name, the database user name, the log file format and the add-on log
 * level. Anyone can read these values, but only SetValues or a subclass can write them.
 */
using log4net.Core;
namespace braraVio.Shared.Logging.Model
{
    #region enum LogFileFormat
    public enum LogFileFormat
    {
        Xml      = 0,
        Text,
        XmlAndText,
        /// <summary>
        /// These aliases share their values with Xml and XmlAndText, so they compare equal to those
        /// names.
        /// </summary>
        XML      = Xml,
        XML_Text = XmlAndText,
    }
    #endregion

    public class LogSettings
    {
        public string DbFileName { get; protected set; }
        public string DbUserName { get; protected set; }
        public LogFileFormat LogFileType { get; protected set; }
        public Level AddOnLogLevel { get; protected set; }

        public void SetValues(string DbFileName, string DbUserName, 
                              LogFileFormat LogFileType, Level AddOnLogLevel)
        {
            this.DbFileName = DbFileName;
            this.DbUserName = DbUserName;
            this.LogFileType = LogFileType;
            this.AddOnLogLevel = AddOnLogLevel;
        }
    }
}
