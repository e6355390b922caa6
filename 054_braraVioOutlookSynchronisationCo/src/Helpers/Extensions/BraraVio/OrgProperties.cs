/*
 * Extension methods for reading values from a DbServer Properties collection. The typed
 * TryReadProperty overloads all delegate to TryReadPropertyInternal, which refreshes the
 * collection, reads the raw value and converts it to the requested type. GetValue reads without
 * refreshing or converting, and returns the value only when it already has the requested type.
 * FetchDaysFromProperties and CheckGSOLS build on these readers: the first for the appointment
 * sync range, the second for a check that can show a message box.
 */
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.BraraVio
{
    public static class OrgProperties
    {
        /// <summary>
        /// Every TryReadProperty overload follows the same steps: reset the out value, call
        /// TryReadPropertyInternal with its own type, and accept the result only if it has that
        /// type. As a result, value is 0, null, false or default(DateTime) whenever false is
        /// returned.
        /// </summary>
        public static bool TryReadProperty(this Properties properties, string name, out int value)
        {
            value = 0;

            if (!TryReadPropertyInternal(properties, name, typeof(int), out object result))
            {
                return false;
            }

            if (result is int resultAsInt)
            {
                value = resultAsInt;
                return true;
            }

            return false;
        }

        public static bool TryReadProperty(this Properties properties, string name, out long value)
        {
            value = 0;

            if (!TryReadPropertyInternal(properties, name, typeof(long), out object result))
            {
                return false;
            }

            if (result is long resultAsLong)
            {
                value = resultAsLong;
                return true;
            }

            return false;
        }

        public static bool TryReadProperty(this Properties properties, string name, out double value)
        {
            value = 0;

            if (!TryReadPropertyInternal(properties, name, typeof(double), out object result))
            {
                return false;
            }

            if (result is double resultAsDouble)
            {
                value = resultAsDouble;
                return true;
            }

            return false;
        }

        /// <summary>
        /// Succeeds for any non-null raw value, because non-strings are turned into text. An int 42
        /// gives "42", and a stored empty string returns true with "".
        /// </summary>
        public static bool TryReadProperty(this Properties properties, string name, out string value)
        {
            value = null;

            if (!TryReadPropertyInternal(properties, name, typeof(string), out object result))
            {
                return false;
            }

            value = result as string;
            return value != null;
        }

        public static bool TryReadProperty(this Properties properties, string name, out bool value)
        {
            value = false;

            if (!TryReadPropertyInternal(properties, name, typeof(bool), out object result))
            {
                return false;
            }

            if (result is bool resultAsBool)
            {
                value = resultAsBool;
                return true;
            }

            return false;
        }

        public static bool TryReadProperty(this Properties properties, string name, out DateTime value)
        {
            value = default;

            if (!TryReadPropertyInternal(properties, name, typeof(DateTime), out object result))
            {
                return false;
            }

            if (result is DateTime resultAsDate)
            {
                value = resultAsDate;
                return true;
            }

            return false;
        }

        /// <summary>
        /// Defaults are 30 days back and 365 days ahead. Each property replaces its default only
        /// when it reads as an int; for example, OSOLS_AppointmentsSyncPastDays = "14" gives (14,
        /// 365).
        /// </summary>
        public static (int DaysPast, int DaysFuture) FetchDaysFromProperties(this Properties properties)
        {
            var pastDays = 30;
            var futureDays = 365;
            if (TryReadProperty(properties, "OSOLS_AppointmentsSyncPastDays", out int pastDaysTry))
            {
                pastDays = pastDaysTry;
            }
            if (TryReadProperty(properties, "OSOLS_AppointmentsSyncFutrDays", out int futueDaysTry))
            {
                futureDays = futueDaysTry;
            }

            return (pastDays, futureDays);
        }

        /// <summary>
        /// Returns true when dataType is not exactly braraVio.Contact or braraVio.Appointment (an
        /// ordinal, case-sensitive match), or when GSOLS_Name is absent. Otherwise it shows the
        /// uninstall instructions in a message box and returns false.
        /// </summary>
        public static bool CheckGSOLS(this Properties properties, string dataType)
        {
            string[] dataTypesToCheckGSOLS = new string[]
            {
                "braraVio.Contact",
                "braraVio.Appointment"
            };

            if (!dataTypesToCheckGSOLS.Contains(dataType) || !properties.IsItem("GSOLS_Name"))
            {
                return true;
            }

            string txt = ResourcesDecoder.UninstallInstructionsLegacyAddOn;
            string capt = ResourcesDecoder.Title;
            txt.ShowMessageBox(capt, 0, 16, 1, 2097152);
            return false;
        }

        public static bool ContainsProperty(this braraVio.Interop.DbServer.Properties properties, string name)
        {
            return properties.IsItem(name);
        }

        /// <summary>
        /// Unlike TryReadProperty, this neither refreshes nor converts. A stored "5" requested as
        /// int yields default(int) = 0, and a stored null also yields the default.
        /// </summary>
        public static T GetValue<T>(this braraVio.Interop.DbServer.Properties properties, string name)
        {
            if (!properties.IsItem(name))
            {
                return default;
            }

            var value = properties[name].Value;
            if (value is T tvalue)
            {
                return tvalue;
            }

            return default;
        }

        /// <summary>
        /// Returns defaultValue both when the property is missing and when its value is not a T.
        /// </summary>
        public static T GetValue<T>(this braraVio.Interop.DbServer.Properties properties, string name, T defaultValue)
        {
            if (properties.IsItem(name))
            {
                var value = properties[name].Value;
                if (value is T tvalue)
                {
                    return tvalue;
                }
            }

            return defaultValue;
        }

        /// <summary>
        /// Converts the raw value in stages: exact type, then bool text, numeric text, date text,
        /// and finally Convert.ChangeType. Every exception, including those from Refresh or the
        /// indexer, is swallowed and reported as false.
        /// </summary>
        private static bool TryReadPropertyInternal(Properties properties, string name, Type targetType, out object value)
        {
            value = null;

            try
            {
                // Each read refreshes the collection before looking up the name, which GetValue
                // does not do.
                properties.Refresh();

                if (!properties.IsItem(name))
                {
                    return false;
                }

                object rawValue = properties[name].Value;
                if (rawValue == null)
                {
                    return false;
                }

                Type finalized = targetType;

                // Only these six target types are served; any other type fails even where a
                // conversion would exist.
                if (!new[]
                {
                    typeof(int),
                    typeof(long),
                    typeof(double),
                    typeof(string),
                    typeof(bool),
                    typeof(DateTime)
                }.Contains(finalized))
                {
                    return false;
                }

                // A raw value that already has the target type is returned as is, with no parsing.
                if (finalized.IsInstanceOfType(rawValue))
                {
                    value = rawValue;
                    return true;
                }

                // Non-strings are rendered with the invariant culture, so a double 1.5 becomes
                // "1.5". Blank text becomes null, which skips all the text parsers below.
                var asString = rawValue as string ?? Convert.ToString(rawValue, CultureInfo.InvariantCulture);
                if (string.IsNullOrWhiteSpace(asString))
                {
                    asString = null;
                }

                // bool.TryParse accepts true or false in any letter case. Other text is matched
                // against True or Wahr, ignoring case, and anything else still succeeds with
                // false; for example, "1" or "ja" returns true with value false.
                if (finalized == typeof(bool) && asString != null)
                {
                    if (bool.TryParse(asString, out bool b))
                    {
                        value = b;
                        return true;
                    }
                    else
                    {
                        var st = asString.Trim();
                        Dictionary<string, bool> fromGermanToBool = new Dictionary<string, bool>(StringComparer.OrdinalIgnoreCase)
                        {
                            ["True"] = true,
                            ["Wahr"] = true
                        };
                        value = fromGermanToBool.TryGetValue(st, out bool b2) && b2;
                        return true;
                    }
                }


                if (asString != null)
                {
                    // NumberStyles.Any with the invariant culture allows signs, thousands
                    // separators and a currency symbol, so "1,000" read as int gives 1000.
                    var ns = NumberStyles.Any;
                    if (finalized == typeof(int) && int.TryParse(asString, ns, CultureInfo.InvariantCulture, out int i))
                    {
                        value = i;
                        return true;
                    }

                    if (finalized == typeof(long) && long.TryParse(asString, ns, CultureInfo.InvariantCulture, out long l))
                    {
                        value = l;
                        return true;
                    }

                    if (finalized == typeof(double) && double.TryParse(asString, ns, CultureInfo.InvariantCulture, out double d))
                    {
                        value = d;
                        return true;
                    }
                }

                if (finalized == typeof(DateTime))
                {
                    if (rawValue is DateTime dt)
                    {
                        value = dt;
                        return true;
                    }

                    if (asString != null)
                    {
                        // Text is tried with the current culture first, so where both cultures
                        // accept it, the current culture's reading wins.
                        if (DateTime.TryParse(asString, CultureInfo.CurrentCulture, DateTimeStyles.None, out DateTime dt2)
                            || DateTime.TryParse(asString, CultureInfo.InvariantCulture, DateTimeStyles.None, out dt2))
                        {
                            value = dt2;
                            return true;
                        }
                    }
                }

                // Last resort for values the text parsers rejected. For example, a double 2.5
                // requested as int fails int.TryParse on "2.5" but converts here to 2, since
                // Convert rounds to even; a failed conversion throws and ends in false.
                try
                {
                    var changed = Convert.ChangeType(rawValue, finalized, CultureInfo.InvariantCulture);
                    if (changed != null)
                    {
                        value = changed;
                        return true;
                    }
                }
                catch
                {
                }
            }
            catch
            {
            }

            value = default;
            return false;
        }
    }
}
