/*
 * Picks a user's culture. A Language entry in the user's private properties wins; otherwise a
 * fallback is used, which the addon-prefix overload reads from the database property
 * prefix_DefaultLanguage.
 */
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using System;
using System.Globalization;
using System.Runtime.Remoting.Contexts;

namespace braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.BraraVio
{
    public static class OrgUser
    {
        public static CultureInfo GetCurrentCulture(this User user, CultureInfo defaultCulture)
        {
            CultureInfo culture = null;
            try
            {
                // The value is lower-cased before conversion. An absent entry gives empty text,
                // and any exception while reading or converting leaves culture null, so
                // defaultCulture is returned in both cases.
                string culturePrp = user.PrivateProperties.GetValue("Language", string.Empty).ToLower();
                if (!string.IsNullOrWhiteSpace(culturePrp))
                {
                    culture = culturePrp.ToCultureInfo();
                }
            }
            catch (Exception)
            {
                culture = null;
            }
            return culture ?? defaultCulture;
        }

        public static CultureInfo GetCurrentCulture(this User user, string addonPrefix)
        {
            Database db = user.Parent.Parent;
            Properties dbProps = db.Properties;

            string dbCultureString = dbProps.GetValue($"{addonPrefix}_DefaultLanguage", string.Empty);
            CultureInfo dbCulture = dbCultureString.ToCultureInfo();
            return user.GetCurrentCulture(dbCulture);
        }
    }
}
