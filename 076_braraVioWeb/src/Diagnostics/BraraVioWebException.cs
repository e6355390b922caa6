/*
 * A root exception for the web components, built on HttpException so it can carry an HTTP status
 * code. The constructors chain a shared default message into the matching HttpException
 * constructor. HttpWebCode supplies named status numbers to pass in.
 */
using System;
using System.Web;

namespace braraVio.Web.Diagnostics {
    /// <summary>
    ///     <para>Represents an exception which is thrown for every type of internal error.</para>
    ///     <para>
    ///         This is the class to inherit if you create a new exception type.
    ///     </para>
    /// </summary>
    public class BraraVioWebException : HttpException {
        #region Constructors

        public BraraVioWebException()
            : this("An exception was thrown by one of the BraraVioWeb components!") { }

        public BraraVioWebException(Exception innerException)
            : this("An exception was thrown by one of the BraraVioWeb components!", innerException) { }

        public BraraVioWebException(string message)
            : base(message) { }

        public BraraVioWebException(string message, Exception innerException)
            : base(message, innerException) { }

        /// <summary>
        /// The errorCode goes into HttpException's HTTP code slot, so it becomes the status the
        /// exception reports, for example 404 from HttpWebCode.NotFound.
        /// </summary>
        public BraraVioWebException(Exception innerException, int errorCode)
            : this(innerException, errorCode, "An exception was thrown by one of the BraraVioWeb components!") { }

        public BraraVioWebException(string message, int errorCode)
            : base(errorCode, message) { }

        public BraraVioWebException(Exception innerException, int errorCode, string message)
            : base(errorCode, message, innerException) { }

        /// <summary>
        /// Does the same as the (string, int) constructor; only the argument order differs.
        /// </summary>
        public BraraVioWebException(int statusCode, string message)
            : base(statusCode, message) { }

        #endregion
    }

    /// <summary>
    /// Plain integer constants for the status codes; there are no instance members.
    /// </summary>
    public class HttpWebCode {
        #region HTTP Status Codes

        public const int BadRequest = 400;
        public const int Unauthorized = 401;
        public const int Forbidden = 403;
        public const int NotFound = 404;
        public const int MethodNotAllowed = 405;
        public const int NotAcceptable = 406;
        public const int RequestTimeout = 408;
        public const int UnsupportedMediaType = 415;
        public const int InternalServerError = 500;
        public const int NotImplemented = 501;
        public const int ServiceUnavailable = 503;

        #endregion
    }
}
