/*
 * Filters Outlook recipients by To, CC or BCC type, lazily through LINQ, by comparing
 * Recipient.Type with the integer value of OlMailRecipientType.
 */
using System.Collections.Generic;
using System.Linq;
using Microsoft.Office.Interop.Outlook;

namespace braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.Outlook
{
    public static class OlRecipient
    {
        public static IEnumerable<Recipient> OnlyTo(this IEnumerable<Recipient> recipients)
        {
            return recipients.OfType(OlMailRecipientType.olTo);
        }

        public static IEnumerable<Recipient> OnlyCc(this IEnumerable<Recipient> recipients)
        {
            return recipients.OfType(OlMailRecipientType.olCC);
        }

        public static IEnumerable<Recipient> OnlyBcc(this IEnumerable<Recipient> recipients)
        {
            return recipients.OfType(OlMailRecipientType.olBCC);
        }

        public static IEnumerable<Recipient> OnlyToAndCc(this IEnumerable<Recipient> recipients)
        {
            // Yields all To recipients first and then all CC recipients, enumerating the source
            // twice.
            return recipients.OfType(OlMailRecipientType.olTo).Concat(recipients.OfType(OlMailRecipientType.olCC));
        }

        private static IEnumerable<Recipient> OfType(this IEnumerable<Recipient> recipients, OlMailRecipientType type)
        {
            // Recipient.Type is an int, so the enum is cast for the comparison.
            return recipients.Where(recipient => recipient.Type == (int)type);
        }

    }
}
