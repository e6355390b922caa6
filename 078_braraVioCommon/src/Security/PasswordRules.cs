using System;
using System.Linq;
using System.Net;
using System.Security;

namespace braraVio.Common.Security
{
    /// <summary>
    /// The limits that a new password must keep, as a program's settings give them.
    /// </summary>
    public class PasswordRulesSettings
    {
        public int MinLength { get; set; }

        public int MaxLength { get; set; }

        public int MinCountCapitals { get; set; }

        public int MinCountNumeric { get; set; }

        public int MinCountSymbols { get; set; }

        public bool CanBeEmpty { get; set; }
    }

    /// <summary>
    /// Checks a password against its rules: its length, and the least number of capitals, digits and
    /// symbols (characters that are neither letters nor digits) it holds.
    /// </summary>
    public class PasswordRules
    {
        public PasswordRules(PasswordRulesSettings settings)
        {
            MinLength = settings.MinLength;
            MaxLength = settings.MaxLength;
            MinCountCapitals = settings.MinCountCapitals;
            MinCountNumeric = settings.MinCountNumeric;
            MinCountSymbols = settings.MinCountSymbols;
            CanBeEmpty = settings.CanBeEmpty;
        }

        public int MinLength { get; }

        public int MaxLength { get; }

        public int MinCountCapitals { get; }

        public int MinCountNumeric { get; }

        public int MinCountSymbols { get; }

        public bool CanBeEmpty { get; }

        public bool ValidateRules(SecureString password)
        {
            string text = new NetworkCredential(string.Empty, password).Password ?? string.Empty;
            return text.Length >= MinLength && (MaxLength <= 0 || text.Length <= MaxLength)
                   && text.Count(char.IsUpper) >= MinCountCapitals
                   && text.Count(char.IsDigit) >= MinCountNumeric
                   && text.Count(c => !char.IsLetterOrDigit(c)) >= MinCountSymbols;
        }
    }

    public static class SecureStringExtensions
    {
        /// <summary>
        /// Whether two secure strings hold the same text (both empty when one is missing).
        /// </summary>
        public static bool SecureStringEqual(this SecureString self, SecureString other, bool ignoreCase)
        {
            string first = self == null ? string.Empty : new NetworkCredential(string.Empty, self).Password;
            string second = other == null ? string.Empty : new NetworkCredential(string.Empty, other).Password;
            return string.Equals(first, second, ignoreCase ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal);
        }
    }
}
