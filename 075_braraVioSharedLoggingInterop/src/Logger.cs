/*
 * Gives COM clients an instance-based log4net logger that writes messages prefixed with an add-on,
 * class and procedure name. A client first calls Initialize with an InteropLogSettings object, an
 * add-on name and a class name. Initialize configures log output for the add-on if LogConfigurator
 * reports none yet, then fetches a log4net logger named after the add-on and class. Each logging
 * method prepends that name and the procedure to the message, and does nothing if Initialize has
 * not run. The Is...Enabled properties read the logger's level checks directly, so they need
 * Initialize first. The two exception variants append a VBA error number and description to the
 * text.
 */
using log4net;
using System;
using System.Diagnostics;
using System.Runtime.InteropServices;

namespace braraVio.Shared.Logging.Interop
{
    [ComVisible(true)]
    [Guid("13F367C2-FFB4-4F8C-96F4-BB1207CE7163")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface ILogger
    {
        void Initialize(InteropLogSettings settings, string addOn, string className);

        bool IsDebugEnabled { get; }
        bool IsInfoEnabled { get; }
        bool IsWarnEnabled { get; }
        bool IsErrorEnabled { get; }
        bool IsFatalEnabled { get; }

        void Debug(string procedure, string message);
        void Info(string procedure, string message);
        void Warn(string procedure, string message);
        void Error(string procedure, string message);
        void ErrorException(string procedure, string message, int number, string description);
        void Fatal(string procedure, string message);
        void FatalException(string procedure, string message, int number, string description);
    }

    /// <summary>
    /// Interoperable Logger eine die Ausgabe in die Datenbank vornimmt
    /// </summary>
    /// <remarks>
    /// Aufgrund der Einschränkungen in VBA wird eine nicht statische Log4Net Methode verwendet.
    /// Es erfolgt eine Übergabe der Informationen beim Aufruf der jeweiligen Log4Net Methode.
    /// 
    /// Bei diesem Logger fehlt die Übergabe des Stacktrace.S
    /// Dies ist in VBA möglich, aber aufgrund der Zusatzinformationen zu früh im Aufruf
    /// </remarks>
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("AF56A8B3-866D-408D-B6FD-CFBF00280375")]
    [ComDefaultInterface(typeof(ILogger))]
    [Serializable]
    public class Logger : ILogger
    {
        /// <summary>
        /// Null until Initialize runs; the logging methods use this as their guard.
        /// </summary>
        private ILog _log;
        /// <summary>
        /// After Initialize this holds "addOn.className.", and the trailing dot separates it from
        /// the procedure name in each message.
        /// </summary>
        private String _logPrefix;

        public Logger() { }

        #region COM interop objects
        [ComVisible(true)]
        public void Initialize(InteropLogSettings settings, String addOnName, String className)
        {
            // Spaces are removed from the name. For "My Add On" and class "Sheet1", the logger is
            // "MyAddOn.Sheet1" and the prefix is "MyAddOn.Sheet1.".
            var addOn = addOnName.Replace(" ", String.Empty);

            // Output is configured only when none is reported for the stripped name, so later
            // classes of the same add-on reuse the configuration made by the first Initialize
            // call.
            if (!LogConfigurator.IsOutputInitialized(addOn))
            {
                // settings must not be null here, and the LogSettings it returns is null unless
                // SetValues was called beforehand.
                LogConfigurator.ConfigureVbaOutput(settings.GetLogSettings(), addOnName, addOn);
            }

            _logPrefix = addOn + "." + className;
            // The logger is fetched before the dot is appended, so its name has no trailing dot
            // and log4net's dotted hierarchy places it under the add-on name.
            _log = LogManager.GetLogger(_logPrefix);
            _logPrefix += ".";
        }

        [ComVisible(true)]
        public bool IsDebugEnabled { get { return _log.IsDebugEnabled; } set { } }
        
        [ComVisible(true)]
        public bool IsInfoEnabled { get { return _log.IsInfoEnabled; } set { } }

        [ComVisible(true)]
        public bool IsWarnEnabled { get { return _log.IsWarnEnabled; } set { } }

        [ComVisible(true)]
        public bool IsErrorEnabled { get { return _log.IsErrorEnabled; } set { } }
        
        [ComVisible(true)]
        public bool IsFatalEnabled { get { return _log.IsFatalEnabled; } set { } }

        [ComVisible(true)]
        public void Debug(String procedure, String message)
        {
            // Calls made before Initialize are dropped without error.
            if (_log == null) { return; }
            // With prefix "MyAddOn.Sheet1.", procedure "Run" and message "started", this logs
            // "MyAddOn.Sheet1.Run - started".
            _log.DebugFormat("{0}{1} - {2}", _logPrefix, procedure, message);
        }

        [ComVisible(true)]
        public void Info(String procedure, String message)
        {
            if (_log == null) { return; }
            _log.InfoFormat("{0}{1} - {2}", _logPrefix, procedure, message);
        }

        [ComVisible(true)]
        public void Warn(String procedure, String message)
        {
            if (_log == null) { return; }
            _log.WarnFormat("{0}{1} - {2}", _logPrefix, procedure, message);
        }

        [ComVisible(true)]
        public void Error(String procedure, String message)
        {
            if (_log == null) { return; }
            _log.ErrorFormat("{0}{1} - {2}", _logPrefix, procedure, message);
        }

        [ComVisible(true)]
        public void ErrorException(String procedure, String message, int number, String description)
        {
            if (_log == null) { return; }
            // For number 1004 and description "Failed", the text ends with "VBA ErrorNo: 1004
            // Desc: Failed"; the number is formatted as a plain integer.
            _log.ErrorFormat("{0}{1} - {2}  VBA ErrorNo: {3} Desc: {4}", _logPrefix, procedure, message, number, description);
        }

        [ComVisible(true)]
        public void Fatal(String procedure, String message)
        {
            if (_log == null) { return; }
            _log.FatalFormat("{0}{1} - {2}", _logPrefix, procedure, message);
        }

        [ComVisible(true)]
        public void FatalException(String procedure, String message, int number, String description)
        {
            if (_log == null) { return; }
            // Uses the same layout as ErrorException, written at fatal level.
            _log.FatalFormat("{0}{1} - {2}  VBA ErrorNo: {3} Desc: {4}", _logPrefix, procedure, message, number, description);
        }
        #endregion
    }
}
