using Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.Managers.Interops;
using braraVio.Outlook.Synchronisation.Shared.Constants.Syncing;
using System;
using System.Linq;
using System.Text.RegularExpressions;

namespace braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.System
{
    /// <summary>
    /// Static class for string based extensions. 
    /// </summary>
    public static class SysString
    {
        /// <summary>
        /// Checks if the given string value has a valid DateTime representation.
        /// </summary>
        /// <param name="value"></param>
        /// <param name="nameOfProperty"></param>
        /// <param name="result"></param>
        /// <returns></returns>
        public static bool TryGetDateTime(this string value, string nameOfProperty, out DateTime result)
        {
            // An empty value is not an error; it returns false with the placeholder date.
            if (string.IsNullOrEmpty(value))
            {
                result = Boundaries.DefaultOlDateTime;
                return false;
            }

            // Parsing uses the current culture; a non-empty text it cannot read throws rather than
            // returning false.
            if (!DateTime.TryParse(value, out result))
                throw new ArgumentException(@"Die Variable enthält keine gültige Zeichenfolgendarstellung von Datum und Uhrzeit.", nameOfProperty);

            return true;
        }

        /// <summary>
        /// Gets the name of of the foreign key constraint. 
        /// </summary>
        /// <param name="tableName"></param>
        /// <returns></returns>
        public static string GetFeatureFKName(this string tableName)
        {
            switch (tableName)
            {
                case "Adressen":
                case "Adressmerkmale":
                    return "AdressID";

                case "Ansprechpartner":
                case "AnsprechpartnerMerkmale":
                    return "AnsprechpartnerID";

                // Only the four listed table names are accepted.
                default: throw new ArgumentOutOfRangeException(nameof(tableName), tableName, "There is no implementation for the tableName feature table!");
            }
        }
        
        /// <summary>
        /// Builds a filter that matches the given ID field of the table against each of the given values.
        /// </summary>
        /// <param name="tableName"></param>
        /// <param name="separator"></param>
        /// <param name="args"></param>
        /// <returns></returns>
        public static string GetIDFilter(this string tableName, string separator = "", params string[] args)
        {
            // args[0] is unused, args[1] is the field name and each later value gives one clause.
            // Fewer than two args makes this size negative and it throws.
            var query = new string[args.Length - 2];
            for (var i = 2; i < args.Length; i++)
            {
                // Example: table "Adressen", args ["x", "AdressID", "1", "2"] with separator " or
                // " give ' Adressen->AdressID="1" or  Adressen->AdressID="2"'.
                query[i - 2] = $" {tableName}->{args[1]}=\"{args[i]}\"";
            }

            return string.Join(separator, query);
        }
        
        public static string GetFeatureValueFilter(this string featureTableName, params string[] args)
        {
            // args[1] is the feature name and args[2] its value; args[0] is not read.
            return $" {featureTableName}->Merkmal=\"{args[1]}\" and {featureTableName}->Wert=\"{args[2]}\"";
        }

        public static bool CheckTable(this string tableName, string orgTableName)
        {
            // An empty original table always passes; otherwise the names must match without regard
            // to case.
            if (!string.IsNullOrEmpty(orgTableName) &&
                !string.Equals(tableName, orgTableName, StringComparison.OrdinalIgnoreCase))
            {
                throw new ArgumentException($@"Sie möchten Daten in die Tabelle {tableName} einfügen, aber diese Daten existieren bereits in der Tabelle {orgTableName}.");
            }

            return true;
        }
        public static string GetFeatureParentIdFilter(this string featureTableName, params string[] args)
        {
            return $" {featureTableName}->Merkmal=\"OutlookFavorit\" and {featureTableName}->{args[1]}=\"{args[2]}\"";
        }
        
        /// <summary>
        /// Gets the semicolon-separated participants without the organizer. 
        /// </summary>
        /// <param name="requiredAttendees"></param>
        /// <param name="organizer"></param>
        /// <returns></returns>
        public static string GetParticipants(this string requiredAttendees, string organizer)
        {
            if (string.IsNullOrWhiteSpace(requiredAttendees))
            {
                return string.Empty;
            }

            var participants = requiredAttendees.Split(new [] { ';' }, StringSplitOptions.RemoveEmptyEntries)
                .Select(p => p.Trim())
                .ToList();

            if (!string.IsNullOrWhiteSpace(organizer))
            {
                // Every entry equal to the organizer is removed, ignoring case; duplicates of
                // other names are kept.
                participants.RemoveAll(p => string.Equals(p, organizer, StringComparison.OrdinalIgnoreCase));
            }

            return string.Join(";", participants);
        }

        /// <summary>
        /// Gets the name of a data type.
        /// </summary>
        /// <param name="dataType"></param>
        /// <returns></returns>
        public static string GetDataTypeName(this string dataType)
        {
            switch (dataType)
            {
                case "braraVio.Contact":
                    return "der Kontakte";
                case "braraVio.Appointment":
                    return "der Termine";
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// Gets the SMTP-address of an string-based email address. 
        /// </summary>
        /// <param name="email"></param>
        /// <param name="application"></param>
        /// <returns></returns>
        public static string ToSmtpAddress(this string email, Microsoft.Office.Interop.Outlook.Application application)
        {
            if (string.IsNullOrEmpty(email))
            {
                return string.Empty;
            }

            using (var comManager = new ComObjectManager())
            {
                // Prüfe, ob die E-Mail kein X.500 ist.
                if (!email.Contains("/"))
                {
                    return email.ToLower();
                }

                // Prüfe, ob die E-Mail ein X.500 ist.
                var matches = Regex.Matches(email, "/cn|/o|/ou", RegexOptions.IgnoreCase);
                if (matches.Count == 0)
                {
                    return email.ToLower();
                }

                // Hole System-Objekt
                // Hole das Session-Objekt
                // Hole das AddressEntry-Objekt
                // Prüfe auf ExchangeUser
                // Exchange-Alias bzw. SMTP-Adresse erhalten
                var olApp = comManager.Infuse<Microsoft.Office.Interop.Outlook.Application>(application);
                var session = comManager.Infuse<NameSpace>(olApp.Session);
                var recipient = comManager.Infuse<Recipient>(session.CreateRecipient(email));
                // Every unresolved step falls back to the input unchanged, not lower-cased.
                if (recipient == null)
                {
                    return email;
                }

                if (!recipient.Resolve())
                {
                    return email;
                }

                var addressEntry = comManager.Infuse<AddressEntry>(recipient.AddressEntry);
                if (addressEntry == null)
                {
                    return email;
                }

                var addressEntries = addressEntry.Members;
                // A non-null member list marks a distribution list, which gives an empty result
                // rather than an address.
                if (addressEntries != null)
                {
                    return string.Empty;
                }

                var exchangeUser = comManager.Infuse<ExchangeUser>(addressEntry.GetExchangeUser());
                if (exchangeUser == null)
                {
                    return email;
                }

                var primarySmtpAddress = exchangeUser.PrimarySmtpAddress;
                return string.IsNullOrEmpty(primarySmtpAddress) ? email : primarySmtpAddress.ToLower();
            }
        }

        /// <summary>
        /// Gets the string-based SMTP-address of a given name. 
        /// </summary>
        /// <param name="name"></param>
        /// <param name="application"></param>
        /// <returns></returns>
        public static string GetSmtpAddress(this string name, Microsoft.Office.Interop.Outlook.Application application)
        {
            using (var comManager = new ComObjectManager())
            {
                var olApp = comManager.Infuse<Microsoft.Office.Interop.Outlook.Application>(application);
                var olNameSpace = comManager.Infuse<NameSpace>(olApp.GetNamespace("MAPI"));
                var recipient = comManager.Infuse<Recipient>(olNameSpace.CreateRecipient(name));
                if (recipient.Resolve())
                {
                    var entry = comManager.Infuse<AddressEntry>(recipient.AddressEntry);
                    // Exchange entries need the ExchangeUser for an SMTP address; other entries
                    // already carry it in Address.
                    if (entry.Type == "EX")
                    {
                        var usr = comManager.Infuse<ExchangeUser>(entry.GetExchangeUser());
                        // Returns null when no Exchange user is found, unlike the empty string for
                        // an unresolved name.
                        return usr?.PrimarySmtpAddress.ToLower();
                    }
                    return entry.Address.ToLower();
                }
            }

            return string.Empty;
        }

        /// <summary>
        /// Gets the file extension from a full file name.
        /// </summary>
        /// <param name="fullname"></param>
        /// <returns></returns>
        public static string ToFileExtension(this string fullname)
        {
            // A name without a dot returns the whole name; a trailing dot returns an empty string.
            return string.IsNullOrEmpty(fullname) ? string.Empty : fullname.Split('.').LastOrDefault();
        }
    }
}
