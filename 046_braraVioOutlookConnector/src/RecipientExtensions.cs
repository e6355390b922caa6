using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Office.Interop.Outlook;

namespace braraVio.Outlook.Connector
{
    /// <summary>
    /// Contains extensions for <see cref="Recipient"/> collections
    /// </summary>
    internal static class RecipientExtensions
    {
        /// <summary>
        /// Filters the <see cref="Recipient"/> collection so that only ones remain where <see cref="Recipient.Type"/> is <see cref="OlMailRecipientType.olTo"/>.
        /// </summary>
        /// <param name="recipients">The recipient collection.</param>
        /// <returns>
        /// Returns the filtered collection.
        /// </returns>
        public static IEnumerable<Recipient> OnlyTo(this IEnumerable<Recipient> recipients)
        {
            // The filter is lazy, so the Type of each recipient is read only when the result is
            // enumerated.
            return recipients.OfType(OlMailRecipientType.olTo);
        }

        /// <summary>
        /// Filters the <see cref="Recipient"/> collection so that only ones remain where <see cref="Recipient.Type"/> is <see cref="OlMailRecipientType.olCC"/>.
        /// </summary>
        /// <param name="recipients">The recipients.</param>
        /// <returns>
        /// Returns the filtered collection
        /// </returns>
        public static IEnumerable<Recipient> OnlyCc(this IEnumerable<Recipient> recipients)
        {
            // The filter is lazy like OnlyTo, and it keeps only carbon-copy recipients.
            return recipients.OfType(OlMailRecipientType.olCC);
        }

        /// <summary>
        /// Filters the <see cref="Recipient"/> collection so that only ones remain where <see cref="Recipient.Type"/> is <see cref="OlMailRecipientType.olBCC"/>.
        /// </summary>
        /// <param name="recipients">The recipients.</param>
        /// <returns>
        /// Returns the filtered collection
        /// </returns>
        public static IEnumerable<Recipient> OnlyBcc(this IEnumerable<Recipient> recipients)
        {
            // The filter is lazy like OnlyTo, and it keeps only blind-copy recipients.
            return recipients.OfType(OlMailRecipientType.olBCC);
        }

        /// <summary>
        /// Filters the <see cref="Recipient"/> collection so that only ones remain where <see cref="Recipient.Type"/> is the given <paramref name="type"/> parameter.
        /// </summary>
        /// <param name="recipients">The recipients.</param>
        /// <param name="type">The type.</param>
        /// <returns>
        /// Returns the filtered collection
        /// </returns>
        private static IEnumerable<Recipient> OfType(this IEnumerable<Recipient> recipients, OlMailRecipientType type)
        {
            // Recipient.Type is an int on the interop object, so the enum is cast before
            // comparing. Each access is a COM call per recipient.
            return recipients.Where(x => x.Type == (int)type);
        }

        /// <summary>
        /// Converts the given recipient collection to one string where the names are separated by a comma. Each name is the E-Mail address in SMTP format enclosed in brackets.
        /// </summary>
        /// <param name="recipients">The recipients.</param>
        /// <returns>
        /// Returns the formatted string.
        /// </returns>
        public static string ToFormattedString(this IEnumerable<Recipient> recipients, Application application)
        {
            return recipients.Select(x => string.IsNullOrWhiteSpace(x.Name)
                ? x.Address.ToSmtpAddress(application)
                : string.Format("{0} <{1}>", x.Name, x.Address.ToSmtpAddress(application))).DefaultIfEmpty(string.Empty).Aggregate((c, n) => c + ", " + n);
        }
    }
}
