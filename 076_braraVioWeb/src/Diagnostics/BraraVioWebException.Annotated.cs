using System;
using System.Diagnostics.CodeAnalysis;
using System.Net;
using System.Web;

namespace braraVio.Web.Diagnostics
{
    /// <summary>
    ///     Http statuses cheat-sheet:
    ///     http://www.restapitutorial.com/httpstatuscodes.html
    /// </summary>
    [SuppressMessage("ReSharper", "UnusedMember.Global")]
    public class HttpWebCode
    {
        #region Public

        /// <summary>
        ///     BadRequest = 400
        /// </summary>
        public const int BadRequest = 400;

        /// <summary>
        ///     Unauthorized = 401
        /// </summary>
        public const int Unauthorized = 401;

        /// <summary>
        ///     Forbidden = 403
        /// </summary>
        public const int Forbidden = 403;

        /// <summary>
        ///     NotFound = 404
        /// </summary>
        public const int NotFound = (int) HttpStatusCode.NotFound;

        /// <summary>
        ///     MethodNotAllowed = 405
        /// </summary>
        public const int MethodNotAllowed = 405;

        /// <summary>
        ///     NotAcceptable = 406
        /// </summary>
        public const int NotAcceptable = 406;

        /// <summary>
        ///     RequestTimeout = 408
        /// </summary>
        public const int RequestTimeout = 408;

        /// <summary>
        ///     UnsupportedMediaType = 415
        /// </summary>
        public const int UnsupportedMediaType = 415;

        /// <summary>
        ///     InternalServerError = 500
        /// </summary>
        public const int InternalServerError = (int) HttpStatusCode.InternalServerError;

        /// <summary>
        ///     NotImplemented = 501
        /// </summary>
        public const int NotImplemented = (int) HttpStatusCode.NotImplemented;

        /// <summary>
        ///     ServiceUnavailable = 503
        /// </summary>
        public const int ServiceUnavailable = 503;

        #endregion
    }


    /// <summary>
    ///     Class BraraVioWebException.
    /// </summary>
    public class BraraVioWebException : HttpException
    {
        #region Constructors

        /// <summary>
        ///     Initializes a new instance of the <see cref="BraraVioWebException" /> class.
        /// </summary>
        public BraraVioWebException()
            : this("An exception was thrown by one of the BraraVioWeb components!")
        {
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="BraraVioWebException" /> class.
        /// </summary>
        /// <param name="innerException">The inner exception.</param>
        public BraraVioWebException(Exception innerException)
            : this("An exception was thrown by one of the BraraVioWeb components!", innerException)
        {
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="BraraVioWebException" /> class.
        /// </summary>
        /// <param name="message">The message.</param>
        public BraraVioWebException(string message)
            : base(message)
        {
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="BraraVioWebException" /> class.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="innerException">The inner exception.</param>
        public BraraVioWebException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="BraraVioWebException" /> class.
        /// </summary>
        /// <param name="innerException">The inner exception.</param>
        /// <param name="errorCode">Code of the error.</param>
        public BraraVioWebException(Exception innerException, int errorCode)
            : this(innerException, errorCode, "An exception was thrown by one of the BraraVioWeb components!")
        {
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="BraraVioWebException" /> class.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="errorCode">Code of the error.</param>
        public BraraVioWebException(string message, int errorCode)
            : base(errorCode, message)
        {
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="BraraVioWebException" /> class.
        /// </summary>
        /// <param name="innerException">The inner exception.</param>
        /// <param name="errorCode">Code of the error.</param>
        /// <param name="message">The message.</param>
        public BraraVioWebException(Exception innerException, int errorCode, string message)
            : base(errorCode, message, innerException)
        {
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="BraraVioWebException" /> class.
        /// </summary>
        /// <param name="statusCode">The status code.</param>
        /// <param name="message">The message.</param>
        public BraraVioWebException(int statusCode, string message)
            : base(statusCode, message)
        {
        }

        #endregion
    }
}
