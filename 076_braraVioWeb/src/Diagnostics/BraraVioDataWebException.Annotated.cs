using System;
using System.Diagnostics.CodeAnalysis;

namespace braraVio.Web.Diagnostics
{
    /// <summary>
    ///     Exception on errors in the OrgData web service.
    /// </summary>
    [SuppressMessage("ReSharper", "UnusedMember.Global")]
    public class BraraVioDataWebException : Exception
    {
        #region Constructors

        /// <summary>
        ///     Initializes a new instance of the <see cref="BraraVioDataWebException" /> class.
        /// </summary>
        public BraraVioDataWebException()
            : base("An operation in the OrgData Web Application FAILED!")
        {
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="BraraVioDataWebException" /> class.
        /// </summary>
        /// <param name="message">The message.</param>
        public BraraVioDataWebException(string message)
            : base(message)
        {
        }

        #endregion
    }
}
