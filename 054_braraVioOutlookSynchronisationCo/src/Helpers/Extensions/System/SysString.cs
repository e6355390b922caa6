/*
 * String extensions for the synchronisation code: feature-table lookups and filter expressions for
 * their queries, date parsing, attendee and file-name cleanup, WPF message boxes, key=value
 * parsing, and turning Outlook recipients into lowercase SMTP addresses. The table lookup relies
 * on a dictionary filled once in the static constructor and only read afterwards. SMTP conversion
 * first tries a cheap text heuristic. Only when that fails does it use Outlook's address
 * resolution, returning the trimmed input whenever resolution fails.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using System.Windows;
using Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.API.Constants.Syncing;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Interops;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;
using Application = Microsoft.Office.Interop.Outlook.Application;
using MessageBox = System.Windows.MessageBox;

namespace braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System
{
    public static class SysString
    {
        #region Fields

        /// <summary>
        /// Maps a parent table name to the table holding its features. Lookups are case-sensitive,
        /// and only the two entries added in the static constructor exist.
        /// </summary>
        private static readonly ConcurrentDictionary<string, string> _features;

        #endregion

        #region Constructors

        static SysString()
        {
            _features = new ConcurrentDictionary<string, string>();
            _features.TryAdd("Adressen", "Adressmerkmale");
            _features.TryAdd("Ansprechpartner", "AnsprechpartnerMerkmale");
        }

        #endregion

        #region Methods

        /// <summary>
        /// returns a regex matching pattern
        /// </summary>
        public static string CreateExtensionPattern(this string extension)
        {
            // Appends the end anchor so the pattern matches only at the end of a name. The
            // extension is not escaped, so a '.' in it still matches any character.
            return $"{extension}$";
        }

        public static CultureInfo ToCultureInfo(this string threeLetterIsoLanguageName)
        {
            // Takes the first specific culture with an exactly matching three-letter name, so the
            // region depends on the order GetCultures returns. An unknown name yields the
            // invariant culture.
            return CultureInfo.GetCultures(CultureTypes.SpecificCultures).FirstOrDefault(c => c.ThreeLetterISOLanguageName == threeLetterIsoLanguageName) ?? CultureInfo.InvariantCulture;
        }

        public static string ReplaceInvalidPathChars(this string value, char replacement)
        {
            // Invalid file-name characters include path separators, so applied to a full path this
            // replaces the separators too.
            foreach (var invalidChar in Path.GetInvalidFileNameChars())
            {
                value = value.Replace(invalidChar, replacement);
            }

            return value;
        }

        public static bool TryGetDateTime(this string value, string nameOfProperty, out DateTime result)
        {
            // Empty input yields the Outlook default sentinel and false. Text that is present but
            // cannot be parsed throws instead; parsing uses the current culture.
            if (string.IsNullOrEmpty(value))
            {
                result = Boundaries.DefaultOlDateTime;
                return false;
            }

            if (!DateTime.TryParse(value, out result))
            {
                throw new ArgumentException(ResourcesDecoder.DateTimeFormatException, nameof(nameOfProperty));
            }

            return true;
        }

        public static string GetFeatureTableName(this string parentTableName)
        {
            if (_features.TryGetValue(parentTableName, out var featureTableName))
            {
                return featureTableName;
            }

            // Only "Adressen" and "Ansprechpartner" are known; any other name, including a feature
            // table name, throws.
            throw new ArgumentException(string.Format(ResourcesDecoder.WrongTable, parentTableName), nameof(parentTableName));
        }

        public static string GetFeatureFKName(this string tableName)
        {
            // A parent table and its feature table map to the same key column name.
            return tableName switch
            {
                "Adressen" => "AdressID",
                "Adressmerkmale" => "AdressID",
                "Ansprechpartner" => "AnsprechpartnerID",
                "AnsprechpartnerMerkmale" => "AnsprechpartnerID",
                _ => throw new ArgumentOutOfRangeException(nameof(tableName), tableName, "There is no implementation for the tableName feature table!")
            };
        }

        public static string GetIDFilter(this string tableName, string separator = "", params string[] args)
        {
            // args[0] is not read, args[1] is the field, and every later element adds one clause.
            // With tableName "Adressen", separator " OR " and args {"x","AdressID","1","2"}, the
            // result is ' Adressen->AdressID="1" OR  Adressen->AdressID="2"'.
            var ids = new string[args.Length - 2];

            for (var i =2; i < args.Length; i++)
            {
                ids[i-2] = $" {tableName}->{args[1]}=\"{args[i]}\"";
            }

            return string.Join(separator, ids);
        }

        public static string GetFeatureValueFilter(this string featureTableName, params string[] args)
        {
            // args[0] is not read; args[1] and args[2] are alternative feature names and args[3]
            // is the value.
            return $" ({featureTableName}->Merkmal=\"{args[1]}\" OR {featureTableName}->Merkmal=\"{args[2]}\") AND {featureTableName}->Wert=\"{args[3]}\"";   
        }

        public static bool CheckTable(this string tableName, string orgTableName)
        {
            // An empty orgTableName accepts any table; otherwise the names must match ignoring
            // case. A mismatch throws, so this never returns false.
            if (!string.IsNullOrEmpty(orgTableName) && !string.Equals(tableName, orgTableName, StringComparison.OrdinalIgnoreCase))
            {
                throw new ArgumentException(string.Format(ResourcesDecoder.CheckTable, tableName, orgTableName));
            }

            return true;
        }

        public static string GetFeatureParentIdFilter(this string featureTableName, params string[] args)
        {
            // args[0] is not read; args[1] is the feature name, args[2] the parent key column and
            // args[3] its value.
            return $" {featureTableName}->Merkmal=\"{args[1]}\" AND {featureTableName}->{args[2]}=\"{args[3]}\"";   

        }

        public static string GetParticipants(this string requiredAttendees, string organizer)
        {
            if (string.IsNullOrWhiteSpace(requiredAttendees))
            {
                return string.Empty;
            }

            // Distinct compares case-sensitively, while the organizer is removed ignoring case.
            // "A; B;A ;b" with organizer "b" becomes A, B, b after trimming and Distinct; then B
            // and b are both removed, giving "A".
            var distinctAttendees = requiredAttendees.Split(new [] { ';' }, StringSplitOptions.RemoveEmptyEntries)
                .Select(p=>p.Trim())
                .Distinct().ToList();

            if (!string.IsNullOrWhiteSpace(organizer))
            {
                distinctAttendees.RemoveAll(p => string.Equals(p, organizer, StringComparison.OrdinalIgnoreCase));
            }

            return string.Join(";", distinctAttendees);
        }

        public static string GetDataTypeName(this string dataType)
        {
            // Unknown data types give an empty phrase.
            return dataType switch
            {
                "braraVio.Contact" => "der Kontakte",
                "braraVio.Appointment" => "der Termine",
                _ => string.Empty,
            };
        }

        public static string ToFileExtension(this string fullname)
        {
            if (string.IsNullOrEmpty(fullname))
            {
                return string.Empty;
            }

            // Returns the text after the last '.', without the dot: "archive.tar.gz" gives "gz",
            // and a name without a dot comes back whole.
            return fullname.Split('.').LastOrDefault();
        }

        /// <summary>
        /// Shows a message box; 
        /// returns true if result is Yes OR OK
        /// </summary>
        public static bool ShowMessageBox(this string message, string title, int button = 0, int image = 0, int mbxResult = 0, int options = 0)
        {
            // The integers are cast straight to the WPF enums, so the zero defaults mean an OK
            // button, no image, no default result and no options.
            var buttons = (MessageBoxButton)button;
            var icon = (MessageBoxImage)image;
            var result = (MessageBoxResult)mbxResult;
            var option = (MessageBoxOptions)options;

            var answer = MessageBox.Show(message, title, buttons, icon, result, option);
            return answer == MessageBoxResult.Yes || answer == MessageBoxResult.OK;
        }

        public static async Task<byte[]> ReadAllBytesAsync(this string path)
        {
            using (var stream = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read, 4096, true))
            {
                var bytes = new byte[stream.Length];
                await stream.ReadAsync(bytes, 0, (int)stream.Length).ConfigureAwait(false);
                return bytes;
            }
        }

        public static Dictionary<string, string> ToPageArguments(this string s)
        {
            // A pair is a run of letters, digits, '%', '.' or '-', then '=', then another such
            // run; any other character separates pairs, so "a=1&b=2" gives a→1 and b→2. Each match
            // therefore splits into exactly two parts.
            var regex = new Regex("[A-Za-z0-9%\\.-]+=[A-Za-z0-9%\\.-]+", RegexOptions.IgnoreCase);
            var pairs = regex.Matches(s).Cast<Match>()
                .Select(match => match.Value.Split('=')).ToList();

            var result = new Dictionary<string, string>();
            foreach (var item in pairs)
            {
                var key = item[0];
                var value = item[1];
                // A repeated key keeps its last value, and percent-encoded text is stored
                // undecoded.
                if (result.ContainsKey(key))
                {
                    result[key] = value;
                }
                else
                {
                    result.Add(key,value);
                }
            }
            return result;
        }

        /// <summary>
        /// returns string that is cut off by the separator
        /// </summary>
        public static string TrimSmart(this string value, string separator)
        {
            if (string.IsNullOrEmpty(value))
            {
                return value;
            }

            // Returns the trimmed text before the first separator: "Room 1 | Floor" with "|" gives
            // "Room 1". A leading separator gives an empty string, and text without the separator
            // comes back untrimmed.
            var index = value.IndexOf(separator, StringComparison.Ordinal);

            if (index < 0) return value;//does not contains the separator

            value = value.Substring(0, index).Trim();

            if (!string.IsNullOrEmpty(value)) return value;

            return string.Empty;
        }

        public static Task<string> ToSmtpAddressAsync(this string email, Application application, IInstanceFactory factory)
        {
            // The lookup runs synchronously on the calling thread; only its result is wrapped in a
            // completed task.
            return Task.FromResult(email.ToSmtpAddress(application, factory));
        }

        public static string ToSmtpAddress(this string address, Application application, IInstanceFactory factory)
        {
            if (string.IsNullOrWhiteSpace(address))
                return string.Empty;

            var raw = address.Trim();

            // 1) Erkennung: reine SMTP-Adresse
            if (LooksLikeSmtp(raw))
                return raw.ToLowerInvariant();

            try
            {
                var session = application?.Session;
                if (session == null)
                    return raw;

                // Each COM object taken from the session passes through the pool's Infuse, and the
                // pool is disposed on every return path. Any exception here falls back to the
                // trimmed input.
                using (var pool = factory.Create<IComReleasePool>())
                {
                    var ns = pool.Infuse(session);
                    var recipient = pool.Infuse(ns.CreateRecipient(raw));

                    // Outlook-Adressauflösung
                    if (recipient == null || !recipient.Resolve())
                        return raw;

                    var entry = pool.Infuse(recipient.AddressEntry);
                    if (entry == null)
                        return raw;

                    var smtp = GetSmtpFromAddressEntry(entry, factory);
                    return !string.IsNullOrEmpty(smtp) ? smtp.ToLowerInvariant() : raw;
                }
            }
            catch
            {
                return raw;
            }
        }

        private static bool LooksLikeSmtp(string value)
        {
            // simple Heuristik
            var at = value.IndexOf('@');
            // Requires exactly one '@' that is neither first nor last, and no space or '/'. "a@b"
            // passes, while "@b", "a@" and paths containing '/' go on to resolution.
            if (at <= 0 || at == value.Length - 1)
                return false;

            // zweites @ verboten
            if (value.IndexOf('@', at + 1) != -1)
                return false;

            // Leerzeichen oder CN-Pfade verbieten
            return !value.Contains(" ") && !value.Contains("/");
        }

        /// <summary>
        /// Tries the sources in order. An SMTP-type entry gives its Address; Exchange users and
        /// distribution lists give their primary address. Anything else, including an Exchange
        /// entry without a primary address, reads PR_SMTP_ADDRESS through the PropertyAccessor. Any
        /// exception returns null, which the caller treats as unresolved.
        /// </summary>
        private static string GetSmtpFromAddressEntry(AddressEntry entry, IInstanceFactory factory)
        {
            try
            {
                using (var pool = factory.Create<IComReleasePool>())
                {
                    // SMTP-Eintrag direkt
                    if (entry.Type != null &&
                        entry.Type.Equals("SMTP", StringComparison.OrdinalIgnoreCase))
                        return entry.Address;

                    // Exchange-Nutzer
                    if (entry.AddressEntryUserType == OlAddressEntryUserType.olExchangeUserAddressEntry ||
                        entry.AddressEntryUserType == OlAddressEntryUserType.olExchangeRemoteUserAddressEntry)
                    {
                        var user = pool.Infuse(entry.GetExchangeUser());
                        var primary = user?.PrimarySmtpAddress;
                        if (!string.IsNullOrEmpty(primary))
                            return primary;
                    }

                    // Verteilerliste
                    if (entry.AddressEntryUserType == OlAddressEntryUserType.olExchangeDistributionListAddressEntry)
                    {
                        var dl = pool.Infuse(entry.GetExchangeDistributionList());
                        var primary = dl?.PrimarySmtpAddress;
                        if (!string.IsNullOrEmpty(primary))
                            return primary;
                    }

                    // Contact
                    var pa = pool.Infuse(entry.PropertyAccessor);
                    const string PR_SMTP_ADDRESS =
                        "http://schemas.microsoft.com/mapi/proptag/0x39FE001E";
                    return pa?.GetProperty(PR_SMTP_ADDRESS) as string;
                }
            }
            catch
            {
                return null;
            }
        }


        public static void ThrowTableNotFound(this string tableName)
        {
            // These three helpers always throw InvalidOperationException with a fixed English
            // message naming the table or type.
            throw new InvalidOperationException($"Table '{tableName}' was not found.");
        }

        public static void ThrowNoImportConfiguration(this string dataType)
        {
            throw new InvalidOperationException($"Import configuration missing for type '{dataType}'.");
        }

        public static void ThrowNoInsertPermission(this string tableName)
        {
            throw new InvalidOperationException($"Current user has no permission to insert into table '{tableName}'.");
        }


        #endregion
    }
}
