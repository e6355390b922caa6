/*
 * Exception for a version that does not match the expected one. It passes the fixed number 1000
 * and a resource text to SqlExportException and keeps both version strings for callers to inspect.
 */
using System.Runtime.ConstrainedExecution;
using System.Security;
using System.Security.Permissions;
using braraVio.SqlExport.Engine.Properties;

namespace braraVio.SqlExport.Engine.Diagnostics
{
    public class VersionMismatchException : SqlExportException
    {
        #region CTor

        public VersionMismatchException(string version, string expectedVersion)
            : base(1000, Resources.Exception_VersionMismatch)
        {
            ExpectedVersion = expectedVersion;
            Version = version;
        }

        #endregion

        #region Properties

        public string ExpectedVersion { get; }

        public string Version { get; }

        #endregion
    }
}
