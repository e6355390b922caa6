using System.Linq;

namespace braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.BraraVio
{
    /// <summary>
    /// Extension methods for class <see cref="Interop.DbServer.Properties"/>.
    /// </summary>
    public static class OrgProperties
    {
        /// <summary>
        /// Reads a property from the database.
        /// </summary>
        /// <typeparam name="TValueType">The data type of the property's value.</typeparam>
        /// <param name="properties">The specified <see cref="Interop.DbServer.Properties"/> instance configured for a database property.</param>
        /// <param name="name">The user defined name of the property.</param>
        /// <param name="value">The specific data type of a property.</param>
        /// <returns>The <typeparamref name="TValueType"/>, and returns <see langword="true"/> if read successfully.</returns>
        public static bool TryReadProperty<TValueType>(this Interop.DbServer.Properties properties,
                                                                string name,
                                                                out TValueType value)
        {
            // Any failure, whether a read error or a cast mismatch, is reported as "not found"
            // rather than thrown, so callers can fall back to defaults.
            try
            {
                // Refresh runs before IsItem so that a property added since the collection was
                // last loaded is seen.
                properties.Refresh();
                if (!properties.IsItem(name))
                {
                    value = default;
                    return false;
                }

                // This is an unboxing cast, so the stored type must match TValueType exactly; for
                // example, a value stored as a string read as int throws and ends in the catch,
                // returning false.
                value = (TValueType)properties[name].Value;

                return true;
            }

            catch (global::System.Exception)
            {
                value = default;
                return false;
            }
        }

        /// <summary>
        /// Retrieves the time interval for which it is synchronized.
        /// </summary>
        /// <param name="properties">The specified instance of type <see cref="Interop.DbServer.Properties"/> configured for a database property.</param>
        /// <returns>A tuple of two int values.</returns>
        public static (int pastDays, int futrDays) FetchDaysFromProperties(this Interop.DbServer.Properties properties)
        {
            // These defaults give a window of 30 days back and 365 days ahead when the database
            // has no setting or it cannot be read.
            int pastDays = 30;
            int futrDays = 365;

            // Each bound is read on its own, so a missing past-days property still lets a stored
            // future-days value apply, and the reverse.
            if (properties.TryReadProperty(Constants.Syncing.SyncingUserPropertyName.OsOlsAppointmentsSyncPastDays, out int days))
            {
                pastDays = days;
            }
            if (properties.TryReadProperty(Constants.Syncing.SyncingUserPropertyName.OsOlsAppointmentsSyncFutureDays, out int futrTime))
            {
                futrDays = futrTime;
            }

            return (pastDays, futrDays);
        }

        /// <summary>
        /// Returns <see langword="false"/> if any of braraVio.Outlook.Synchronisation property (containing the prefix: GSOLS) still exists in the current database.
        /// </summary>
        /// <param name="properties">The specified instance of type <see cref="Interop.DbServer.Properties"/> configured for a database property.</param>
        /// <param name="dataType">Data type that is to be synchronized with outlook.</param>
        /// <returns>Returns <see langword="true"/> if the corresponding GSOLS properties are not found, otherwise <see langword="false"/>.</returns>
        public static bool CheckGSOLS(this Interop.DbServer.Properties properties, string dataType)
        {
            // Only contact and appointment syncs are blocked; any other data type passes even when
            // the old add-on's property exists.
            string[] braraVioTypes = { Constants.Outlook.OlDataTypeName.BraraVioContact, Constants.Outlook.OlDataTypeName.BraraVioAppointment };
            // The presence of the GSOLS_Name property alone is taken to mean the older add-on is
            // installed.
            if (braraVioTypes.Contains(dataType) && properties.IsItem("GSOLS_Name"))
            {
                string warnMessage = "braraVio Outlook Synchronisation kann nicht ausgeführt werden, während eine ältere Version des AddOns installiert ist. Gehen Sie folgendermaßen vor, um die ältere Version zu deinstallieren:\r\n"
                                   + "1. Melden Sie sich mit Datenbankverwaltungsrechten an\r\n"
                                   + "2. Rufen Sie die Datenbankeinstellungen auf\r\n"
                                   + "3. Deinstallieren Sie das AddOn \"braraVio OutlookSync\" (nicht zu verwechseln mit \"braraVio Outlook-Synchronisation\")";
                // ServiceNotification shows the box even without an owner window, which a
                // background tray process may not have.
                global::System.Windows.MessageBox.Show(warnMessage, 
                                               Constants.TrayIcon.BalloonTipText.Title,
                                               global::System.Windows.MessageBoxButton.OK,
                                               global::System.Windows.MessageBoxImage.Stop,
                                               global::System.Windows.MessageBoxResult.OK,
                                               global::System.Windows.MessageBoxOptions.ServiceNotification);
                return false;
            }

            return true;
        }
    }
}
