/*
 * Filters Outlook recipients by recipient type and joins a set of them into one display string.
 * Each Only method wraps the private OfType filter, which compares the recipient's integer Type
 * with an OlMailRecipientType value. ToFormattedString renders each recipient with the SMTP
 * address that ToSmtpAddress gives.
 */
using Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.System;
using System.Collections.Generic;
using System.Linq;

namespace braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.Outlook
{
    using Outlook = Microsoft.Office.Interop.Outlook;

    public static class OlRecipient
    {
        public static IEnumerable<Outlook.Recipient> OnlyTo(this IEnumerable<Outlook.Recipient> recipients)
        {
            return recipients.OfType(OlMailRecipientType.olTo);
        }

        public static IEnumerable<Outlook.Recipient> OnlyCc(this IEnumerable<Outlook.Recipient> recipients)
        {
            return recipients.OfType(OlMailRecipientType.olCC);
        }

        public static IEnumerable<Outlook.Recipient> OnlyBcc(this IEnumerable<Outlook.Recipient> recipients)
        {
            return recipients.OfType(OlMailRecipientType.olBCC);
        }

        public static IEnumerable<Outlook.Recipient> OnlyToAndCc(this IEnumerable<Outlook.Recipient> recipients)
        {
            // To recipients come first and CC recipients after them; evaluation is deferred, and
            // the source is enumerated once for each part.
            return recipients.OfType(OlMailRecipientType.olTo).Concat(recipients.OfType(OlMailRecipientType.olCC));
        }

        public static string ToFormattedString(this IEnumerable<Outlook.Recipient> recipients, Outlook.Application application)
        {
            // A recipient with a blank name is written as just the SMTP address, and any other as
            // "Name <address>", all joined by ", ". DefaultIfEmpty lets Aggregate return an empty
            // string for no recipients instead of throwing.
            return recipients.Select(x => string.IsNullOrWhiteSpace(x.Name)
                    ? x.Address.ToSmtpAddress(application)
                    : $"{x.Name} <{x.Address.ToSmtpAddress(application)}>")
                .DefaultIfEmpty(string.Empty).Aggregate((c, n) => c + ", " + n);
        }

        private static IEnumerable<Outlook.Recipient> OfType(this IEnumerable<Outlook.Recipient> recipients, OlMailRecipientType type)
        {
            return recipients.Where(x => x.Type == (int)type);
        }
    }
}
