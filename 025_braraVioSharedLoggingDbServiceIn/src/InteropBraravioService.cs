/*
 * Wraps a BraravioService for COM callers. Initialize builds the wrapped service from a database.
 * Each query first checks that the service exists, then turns the log4net Level or log file format
 * it returns into a string.
 */
using log4net.Core;
using braraVio.Interop.DbServer;
using System;
using System.Runtime.InteropServices;

namespace braraVio.Shared.Logging.DbService.Interop
{
    /// <summary>
    /// Exposed to COM through IBraravioService only; callers must call Initialize before either
    /// query.
    /// </summary>
    [ComVisible(true)]
    [Guid("740A0D3D-1D3D-4638-A73C-BD5CA877C526")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComDefaultInterface(typeof(IBraravioService))]
    [Serializable]
    public class InteropBraravioService : IBraravioService
    {
        private BraravioService? _orgService;

        /// <summary>
        /// COM activation needs a public parameterless constructor, so the wrapped service is
        /// created later, in Initialize.
        /// </summary>
        public InteropBraravioService()
        {
        }

        [ComVisible(true)]
        public void Initialize(Database db)
        {
            // Calling Initialize again replaces the wrapped service with one for the new database.
            _orgService = new BraravioService(db);
        }

        [ComVisible(true)]
        public bool TryToGetPresetAddOnLogLevel(string addOnName, out string? AddOnLogLevel)
        {
            if (_orgService == null)
            {
                throw new NullReferenceException("Database for InteropBraravioService has not been initialized!");
            }

            Level addOnLogLevel;
            // The level is passed to the converter even when the lookup returns false.
            bool returnValue = _orgService.TryToGetPresetAddOnLogLevel(addOnName, out addOnLogLevel!);

            AddOnLogLevel = LevelConverter.ConvertToString(addOnLogLevel);
            return returnValue;
        }

        [ComVisible(true)]
        public string GetLogFileFormat()
        {
            if (_orgService == null)
            {
                throw new NullReferenceException("Database for InteropBraravioService has not been initialized!");
            }

            return LogFileFormatConverter.ConvertToString(_orgService.GetLogFileFormat());
        }
    }
}
