using System;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using log4net;
using Microsoft.Office.Interop.Outlook;

namespace braraVio.Outlook.Connector
{
    /// <summary>
    /// Contains extensions for <see cref="String"/>
    /// </summary>
    internal static class StringExtensions
    {
        #region Fields

        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        #endregion

        #region Methods

        /// <summary>
        /// Converts the given E-Mail address to an SMTP address.
        /// <para>In the case of enterprise addresses a resolving will be involved.</para>
        /// </summary>
        /// <param name="address">The.</param>
        public static string ToSmtpAddress(this string address, Application application)
        {
            // no address retrun empty string
            if (string.IsNullOrEmpty(address))
            {
                // A null or empty address maps to the empty string, so callers never receive null
                // from this path.
                return string.Empty;
            }

            // use pool to cleanup
            using (var pool = new ComReleasePool())
            {
                // check for enterprise address
                if (!address.Contains("/"))
                {
                    // Any address without a slash is treated as plain SMTP and only lower-cased,
                    // with no resolving.
                    return address.ToLower();
                }

                // check for validity
                if (Regex.Matches(address, @"/cn|/o|/ou", RegexOptions.IgnoreCase).Count == 0)
                {
                    // A slash alone is not enough to attempt resolving. A /cn, /o or /ou segment
                    // must also be present, matched case-insensitively.
                    return address.ToLower();
                }

                // get implicit com objects
                var result = pool.Infuse(application);
                // Application and Session are added to the pool so their COM references are
                // released when the using block ends, on every return path.
                var session = pool.Infuse(result.Session);

                // try to resolve address
                var recipient = pool.Infuse(session.CreateRecipient(address));
                if (recipient == null)
                {
                    // For every resolution failure below, the original address is returned
                    // unchanged and is not lower-cased.
                    return address;
                }

                // resolve recipient object
                if (!recipient.Resolve())
                {
                    return address;
                }

                // get address entry for smtp address
                var entry = pool.Infuse(recipient.AddressEntry);
                if (entry == null)
                {
                    return address;
                }

                // get exchange user for
                var user = pool.Infuse(entry.GetExchangeUser());
                if (user == null)
                {
                    return address;
                }

                // get and validate address
                var resolvedAddress = user.PrimarySmtpAddress;
                // An empty primary SMTP address falls back to the input, and a found address is
                // returned in lower case.
                return string.IsNullOrEmpty(resolvedAddress) ? address : resolvedAddress.ToLower();
            }
        }

        /// <summary>
        /// Returns everything after the last dot.
        /// </summary>
        /// <param name="fullname">The fullname.</param>
        /// <returns>
        /// Returns either the file extension or empty string.
        /// </returns>
        public static string ToFileExtension(this string fullname)
        {
            // A name without a dot returns the whole name, and a trailing dot returns an empty
            // string. For example, "a.b.pdf" gives "pdf".
            return string.IsNullOrEmpty(fullname) ? string.Empty : fullname.Split('.').LastOrDefault();
        }

        #endregion
    }
}
