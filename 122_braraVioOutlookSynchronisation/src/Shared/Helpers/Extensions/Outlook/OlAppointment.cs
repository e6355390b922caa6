/*
 * Converts Outlook appointments to and from value lists that follow a field-mapping table for
 * database synchronisation. MapItemToArray reads each mapped field from the appointment and then
 * appends four trailing values. SetOlItemFields takes such an array back, writes each mapped field
 * onto the appointment and stores the org id and table name as user properties. Both methods
 * filter the mapping the same way, so array position i belongs to filtered mapping row i. Fields
 * without a case of their own are read and written by name through ItemProperties, and ReleaseSync
 * saves the item.
 */
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.Shared.Constants.Syncing;
using braraVio.Outlook.Synchronisation.Shared.Enums.BraraVio;
using braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.System;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.Outlook
{
    using Outlook = Microsoft.Office.Interop.Outlook;

    public static class OlAppointment
    {
        /// <summary>
        /// Column 0 of each mapping row holds the Outlook field name, and every row appends exactly
        /// one value, with null standing in for empty values and default dates; the list length is
        /// therefore the filtered row count plus four. The work runs on a thread-pool thread, and
        /// the token only prevents it from starting.
        /// </summary>
        public static async Task<List<object>> MapItemToArray(this Outlook.AppointmentItem appointmentItem, string[,] fieldMappings, object orgId, object orgTableName, bool isStartedSyncOnOutlook, CancellationToken token) => await Task.Run(() =>
        {
            List<object> filteredOlItem = new List<object>();

            string queryType = SysEnum.GetName(QueryType.Constant);
            // SetOlItemFields filters with the same Exclude call, which keeps the array indexes of
            // the two methods aligned.
            string[,] fieldMappingsFiltered = fieldMappings.Exclude(queryType, 1, 0);

            int rowCount = fieldMappingsFiltered.GetLength(0);

            for (int rowNumber = 0; rowNumber < rowCount; rowNumber++)
            {
                string query = fieldMappingsFiltered[rowNumber, 0];

                switch (query)
                {
                    case OlItemFieldsAppointment.Organizer:
                        filteredOlItem.Add(appointmentItem.Organizer);
                        break;
                    case OlItemFieldsAppointment.RequiredAttendees:
                        string requiredAttendees = appointmentItem.RequiredAttendees.GetParticipants(appointmentItem.Organizer);
                        filteredOlItem.Add(requiredAttendees);
                        break;
                    case OlItemFieldsAppointment.Subject:
                        filteredOlItem.Add(appointmentItem.Subject);
                        break;
                    case OlItemFieldsAppointment.Start:
                        // A Start that CheckIfDefault flags goes out as null rather than as its
                        // date value.
                        if (appointmentItem.Start.CheckIfDefault())
                        {
                            filteredOlItem.Add(null);
                            continue;
                        }
                        filteredOlItem.Add(appointmentItem.Start);
                        break;
                    case OlItemFieldsAppointment.End:
                        if (appointmentItem.End.CheckIfDefault())
                        {
                            filteredOlItem.Add(null);
                            continue;
                        }
                        filteredOlItem.Add(appointmentItem.End);
                        break;
                    case OlItemFieldsAppointment.Body:
                        filteredOlItem.Add(appointmentItem.Body?.Trim());
                        break;
                    default:
                        // Any other mapped name is looked up among the item's ItemProperties by
                        // exact name, and a name the item lacks yields null.
                        var value = appointmentItem.GetValue(query);

                        // Null and the empty string are both sent as null.
                        if (value == null || Equals(value, string.Empty))
                        {
                            filteredOlItem.Add(null);
                            continue;
                        }

                        // Only a value that already is a DateTime is stored as DateTime; other
                        // values keep their own type.
                        if (value is DateTime dateResult)
                        {
                            if (dateResult.CheckIfDefault())
                            {
                                filteredOlItem.Add(null);
                                continue;
                            }

                            filteredOlItem.Add(dateResult);
                            break;
                        }

                        filteredOlItem.Add(value);
                        break;
                }
            }

            // For N filtered rows, index N is LastModificationTime, N+1 orgId, N+2 EntryID and N+3
            // orgTableName. With 5 rows the length is 9, so SetOlItemFields finds the id at 9-3 =
            // 6 and the table name at 9-1 = 8.
            filteredOlItem.Add(appointmentItem.LastModificationTime);
            filteredOlItem.Add(orgId);
            filteredOlItem.Add(appointmentItem.EntryID);
            filteredOlItem.Add(orgTableName);

            return filteredOlItem;
        }, token).ConfigureAwait(false);

        /// <summary>
        /// filteredOlItem must hold one entry per filtered mapping row at the same index, followed
        /// by the trailing values from MapItemToArray. Cancellation is checked before each row, so
        /// a cancelled run can leave the item partly updated. Nothing is saved here; ReleaseSync
        /// does that.
        /// </summary>
        public static async Task SetOlItemFields(this Outlook.AppointmentItem appointmentItem, object[] filteredOlItem, string[,] fieldMappings, bool isStartedSyncOnOutlook, CancellationToken token) => await Task.Run(async () =>
        {
            string queryType = SysEnum.GetName(QueryType.Constant);
            string[,] fieldMappingsFiltered = fieldMappings.Exclude(queryType, 1, 0);

            int rowCount = fieldMappingsFiltered.GetLength(0);

            for (int rowNumber = 0; rowNumber < rowCount; rowNumber++)
            {
                token.ThrowIfCancellationRequested();

                string query = fieldMappingsFiltered[rowNumber, 0];

                switch (query)
                {
                    case OlItemFieldsAppointment.RequiredAttendees:
                        appointmentItem.RequiredAttendees = filteredOlItem[rowNumber]?.ToString();
                        break;
                    case OlItemFieldsAppointment.Subject:
                        appointmentItem.Subject = filteredOlItem[rowNumber]?.ToString();
                        break;
                    case OlItemFieldsAppointment.Start:
                        string startStr = filteredOlItem[rowNumber]?.ToString();

                        // Compare returning 1 means the parsed value is strictly later than
                        // Boundaries.UnixEpoch; otherwise the current Start is passed through
                        // GetDefaultOlTime and written back.
                        if (startStr.TryGetDateTime(nameof(query), out var startResult) && DateTime.Compare(startResult, Boundaries.UnixEpoch).Equals(1))
                        {
                            appointmentItem.Start = startResult;
                            break;
                        }

                        appointmentItem.Start = appointmentItem.Start.GetDefaultOlTime();
                        break;
                    case OlItemFieldsAppointment.StartUTC:
                        string startUTCStr = filteredOlItem[rowNumber]?.ToString();

                        // This applies the same rule as Start to the UTC value, with
                        // GetDefaultUtcOlTime as the fallback.
                        if (startUTCStr.TryGetDateTime(nameof(query), out var startUTCResult) && DateTime.Compare(startUTCResult, Boundaries.UnixEpoch).Equals(1))
                        {
                            appointmentItem.StartUTC = startUTCResult;
                            break;
                        }

                        appointmentItem.StartUTC = appointmentItem.StartUTC.GetDefaultUtcOlTime();
                        break;
                    case OlItemFieldsAppointment.StartInStartTimeZone:
                        string startInStartTimeZoneStr = filteredOlItem[rowNumber]?.ToString();

                        // This applies the same rule to the start-time-zone value, with
                        // GetDefaultOlTime as the fallback.
                        if (startInStartTimeZoneStr.TryGetDateTime(nameof(query), out var startInStartTimeZoneResult) && DateTime.Compare(startInStartTimeZoneResult, Boundaries.UnixEpoch).Equals(1))
                        {
                            appointmentItem.StartInStartTimeZone = startInStartTimeZoneResult;
                            break;
                        }

                        appointmentItem.StartInStartTimeZone = appointmentItem.StartInStartTimeZone.GetDefaultOlTime();
                        break;
                    case OlItemFieldsAppointment.End:
                        string endStr = filteredOlItem[rowNumber]?.ToString();
                        // End is compared against the item's Start as it is now, so a Start row
                        // earlier in the mapping is already applied and the row order matters.
                        var start = appointmentItem.Start;

                        if (endStr.TryGetDateTime(nameof(query), out var endResult) && endResult > start)
                        {
                            appointmentItem.End = endResult;
                            break;
                        }

                        // An End that does not parse or is not after Start becomes Start plus 30
                        // minutes; for example, a Start of 10:00 with an End of 09:00 gives an End
                        // of 10:30.
                        appointmentItem.End = start.AddMinutes(30);
                        break;
                    case OlItemFieldsAppointment.EndUTC:
                        string endUTCStr = filteredOlItem[rowNumber]?.ToString();
                        // The UTC end follows the same rule, measured against the item's current
                        // StartUTC.
                        DateTime startUtc_ = appointmentItem.StartUTC;

                        if (endUTCStr.TryGetDateTime(nameof(query), out var endUTCResult) && endUTCResult > startUtc_)
                        {
                            appointmentItem.EndUTC = endUTCResult;
                            break;
                        }

                        appointmentItem.EndUTC = startUtc_.AddMinutes(30);
                        break;
                    case OlItemFieldsAppointment.EndInEndTimeZone:
                        string endInEndTimeZoneStr = filteredOlItem[rowNumber]?.ToString();
                        // The end in the end time zone is measured against StartInStartTimeZone
                        // and falls back to it plus 30 minutes.
                        DateTime startInStartTimeZone = appointmentItem.StartInStartTimeZone;

                        if (endInEndTimeZoneStr.TryGetDateTime(nameof(query), out var endInEndTimeZoneResult) && endInEndTimeZoneResult > startInStartTimeZone)
                        {
                            appointmentItem.EndInEndTimeZone = endInEndTimeZoneResult;
                            break;
                        }

                        appointmentItem.EndInEndTimeZone = startInStartTimeZone.AddMinutes(30);
                        break;
                    case OlItemFieldsAppointment.Body:
                        appointmentItem.Body = filteredOlItem[rowNumber]?.ToString();
                        break;
                    default:
                        var obj = filteredOlItem[rowNumber];
                        var fieldTypeStr = fieldMappingsFiltered[rowNumber, 3];
                        // Column 3 of the mapping names the database field type; when it does not
                        // parse, TryParse leaves type at the enum's default value and the switch
                        // runs with that value.
                        Enum.TryParse(fieldTypeStr, out OrgDbFieldTypesEnum type);

                        switch (type)
                        {
                            case OrgDbFieldTypesEnum.dbfDateTime:
                                var dateTimeStr = obj?.ToString();
                                // A null or empty value gives the placeholder date
                                // Boundaries.DefaultOlDateTime, and that value is written; a text
                                // that is no date throws.
                                dateTimeStr.TryGetDateTime(nameof(query), out var dateTimeResult);
                                await appointmentItem.WriteValue(query, dateTimeResult, token);
                                break;
                            default:
                                // Non-date values that are null or empty are skipped, so the item
                                // keeps whatever that property already holds.
                                if (obj == null || Equals(obj, string.Empty))
                                    continue;

                                await appointmentItem.WriteValue(query, obj, token);
                                break;
                        }

                        break;
                }
            }

            // The org id and table name come from the trailing positions that MapItemToArray
            // appends.
            var id = filteredOlItem[filteredOlItem.Length - 3];
            var tableName = filteredOlItem[filteredOlItem.Length - 1];
            await appointmentItem.SetUserProperties(id, tableName, token);
        }, token);

        /// <summary>
        /// The property is found by exact name and assigned; a name the item does not have is
        /// ignored without error. This scan does not take OutlookLock, unlike the lookup in
        /// GetValue.
        /// </summary>
        public static async Task WriteValue(this Outlook.AppointmentItem appointmentItem, string propertyName, object value, CancellationToken token)
        {
            await Task.Run(() =>
            {
                var prop = (from p in appointmentItem.ItemProperties.Cast<Outlook.ItemProperty>() where p.Name == propertyName select p).FirstOrDefault();

                if (prop != null)
                {
                    prop.Value = value;
                }
            }, token).ConfigureAwait(false);
        }

        /// <summary>
        /// Adds two text user properties, orgID and orgTable, which the third argument also adds as
        /// folder fields; id and table name are stored as strings, or as null.
        /// </summary>
        public static async Task SetUserProperties(this Outlook.AppointmentItem appointmentItem, object id, object tableName, CancellationToken token)
        {
            await Task.Run(() =>
            {
                var oneUserProperty = appointmentItem.UserProperties.Add("orgID", Outlook.OlUserPropertyType.olText, true);
                oneUserProperty.Value = id?.ToString();

                var twoUserProperty = appointmentItem.UserProperties.Add("orgTable", Outlook.OlUserPropertyType.olText, true);
                twoUserProperty.Value = tableName?.ToString();
            }, token).ConfigureAwait(false);
        }

        /// <summary>
        /// Changes made by SetOlItemFields and SetUserProperties are written to the store only by
        /// this Save.
        /// </summary>
        public static async Task ReleaseSync(this Outlook.AppointmentItem appointmentItem, CancellationToken token)
        {
            await Task.Run(() =>
            {
                appointmentItem.Save();
            }, token).ConfigureAwait(false);
        }

        public static object GetValue(this Outlook.AppointmentItem appointmentItem, string query)
        {
            var propertyItem = FindItemProperty(appointmentItem, query);

            // This returns null when the item has no property of that name, and MapItemToArray
            // treats that as an empty value.
            return propertyItem != null ? propertyItem.Value : null;
        }

        public static Outlook.UserProperty FindUserProperty(this Outlook.AppointmentItem appointmentItem, string name)
        {
            // Find returns null when no user property has that name.
            return appointmentItem.UserProperties.Find(name);
        }

        private static Outlook.ItemProperty FindItemProperty(Outlook.AppointmentItem appointmentItem, string query)
        {
            Outlook.ItemProperty property = null;

            bool lockTaken = false;

            try
            {
                // Every FindItemProperty call shares the static OutlookLock, so only one thread at
                // a time enumerates ItemProperties through here. lockTaken makes the finally block
                // release the lock only if Enter acquired it.
                Monitor.Enter(OutlookLock, ref lockTaken);

                // The null check sits inside the try, so the exception still releases the lock
                // through finally.
                if (appointmentItem == null) throw new ArgumentNullException(nameof(appointmentItem));

                foreach (Outlook.ItemProperty prop in appointmentItem.ItemProperties)
                {
                    // Matching is exact and case-sensitive, and the first property with the name
                    // wins.
                    if (!prop.Name.Equals(query)) continue;

                    property = prop;
                    break;
                }
            }
            finally
            {
                if (lockTaken)
                {
                    Monitor.Exit(OutlookLock);
                }
            }

            return property;
        }

        private static readonly object OutlookLock = new object();
    }
}
