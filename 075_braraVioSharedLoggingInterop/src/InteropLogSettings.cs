/*
 * Exposes logging settings to COM callers as strings while keeping them in a Model.LogSettings
 * object for .NET code. A COM client fills the object through SetValues, which creates the inner
 * settings on its first call and converts the log file format and level strings to typed values
 * with the DbService converters. The getters convert those values back to strings and return empty
 * strings until SetValues has run. .NET code, such as Logger.Initialize, reads the typed object
 * through GetLogSettings, which is hidden from COM.
 */
using braraVio.Shared.Logging.Model;
using System;
using System.Runtime.InteropServices;

namespace braraVio.Shared.Logging.Interop
{
    // Interfaces must be public to enable .NET framework class registration
    // for COM interop
    [ComVisible(true)]
    [Guid("7A19B0F9-353E-4D10-AF1B-333B4CE3AC79")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface ILogSettings
    {
        string DbFileName { get; set; }
        string DbUserName { get; set; }
        string LogFileType { get; set; }
        string AddOnLogLevel { get; set; }

        void SetValues(string DbFileName, string DbUserName, string LogLayout, string AddOnLogLevel);
    }

    /// <summary>Settings for logging</summary>
    /// <remarks>Intended for COM Interop</remarks>
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("0FBB6D98-C1D2-4DF9-B5BF-C15A84811DDA")]
    [ComDefaultInterface(typeof(ILogSettings))]
    [Serializable]
    public class InteropLogSettings : ILogSettings
    {
        // --- member variables ------------------------------------------------
        private braraVio.Shared.Logging.Model.LogSettings _settings;

        // --- constructor & main ----------------------------------------------

        public InteropLogSettings(){}


        #region Settings interface

        [ComVisible(true)]
        public String DbFileName
        {
            get
            {
                // The inner settings stay null until SetValues runs, so each getter returns an
                // empty string instead of dereferencing them.
                if (_settings == null) {
                    return String.Empty;
                }
                return _settings.DbFileName;
            }
            // Assignments are accepted but discarded; the value changes only through SetValues.
            set { }
        }

        [ComVisible(true)]
        public String DbUserName
        {
            get
            {
                if (_settings == null)
                {
                    return String.Empty;
                }
                return _settings.DbUserName;
            }
            set { }
        }

        [ComVisible(true)]
        public String LogFileType
        {
            get
            {
                if (_settings == null)
                {
                    return String.Empty;
                }
                // Turns the typed format stored by SetValues back into a string, the reverse of
                // ConvertToLogFileFormat.
                return DbService.LogFileFormatConverter.ConvertToString(_settings.LogFileType);
            }
            set { }
        }

        [ComVisible(true)]
        public String AddOnLogLevel
        {
            get 
            {
                if (_settings == null)
                {
                    return String.Empty;
                }
                // Turns the typed level stored by SetValues back into a string, the reverse of
                // ConvertToLevel.
                return DbService.LevelConverter.ConvertToString(_settings.AddOnLogLevel);
            }
            set { }
        }
        #endregion

        /// <summary>
        /// Hilfsmethode. Vereinfacht Instanziierung von der COM Seite.
        /// </summary>
        [ComVisible(true)]
        public void SetValues(String DbFileName, String DbUserName, String LogFileFormat, String AddOnLogLevel)
        {
            // The instance is created only once, so a repeated call passes new values to the same
            // object rather than replacing the reference an earlier GetLogSettings caller holds.
            if (_settings == null) {
                _settings = new Model.LogSettings();
            }
            // The format and level strings are converted here, so an unrecognized string is
            // handled by the DbService converters.
            _settings.SetValues(DbFileName, DbUserName, 
                DbService.LogFileFormatConverter.ConvertToLogFileFormat(LogFileFormat),
                DbService.LevelConverter.ConvertToLevel(AddOnLogLevel));
        }

        /// <summary>
        /// Returns the underlying log settings
        /// </summary>
        /// <remarks>Intended for direct .NET access</remarks>
        [ComVisible(false)]
        public Model.LogSettings GetLogSettings()
        {
            // Null if SetValues was never called; Logger.Initialize passes this straight to
            // LogConfigurator.
            return _settings;
        }
    }
}
