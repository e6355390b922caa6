using System;
using braraVio.SqlExport.Engine.Properties;

namespace braraVio.SqlExport.Engine.Diagnostics
{
    /// <summary>
    /// Exception explaining errors; contains an error number which originates from the constant
    /// <see cref="OrgDbErrors"/>.
    /// </summary>
    public class SqlExportException : Exception
    {
        #region Constructors
        /// <summary>
        /// Initializes a new instance of the <see cref="SqlExportException"/> class.
        /// </summary>
        /// <param name="errorNumber">The error number.</param>
        public SqlExportException(int errorNumber) :
            base(Resources.Exception_SqlExportExceptionDefault) { this.ErrorNumber = errorNumber; }

        /// <summary>
        /// Initializes a new instance of the <see cref="SqlExportException"/> class.
        /// </summary>
        /// <param name="errorNumber">The error number.</param>
        /// <param name="message">The message.</param>
        public SqlExportException(int errorNumber, string message) :
            base(Resources.Exception_SqlExportExceptionDefault + Environment.NewLine + message) { this.ErrorNumber = errorNumber; }
        #endregion

        #region Properties
        /// <summary>
        /// Gets the error number.
        /// </summary>
        /// <value>The error number.</value>
        public int ErrorNumber { get; }
        #endregion
    }
}
