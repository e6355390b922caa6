using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Constants.Syncing;
using braraVio.Outlook.Synchronisation.API.Enums.BraraVio;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;


namespace braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.Outlook;

using Outlook = Microsoft.Office.Interop.Outlook;

/// <summary>
/// Provides extension methods for <see cref="Outlook.AppointmentItem"/> objects.
/// </summary>
/// <remarks>
/// This static class contains various helper methods that simplify common tasks associated with retrieving and setting
/// properties of appointment items in Microsoft Outlook. The extensions in this class facilitate mapping data between
/// the appointment items and other data structures, allowing for easier integration with external data sources. This is particularly
/// useful in synchronization scenarios, such as synchronizing Outlook appointments with another application or database.
/// </remarks>
public static class OlAppointment
{
    // Lock for synchronizing access to the Outlook object model.
    private static readonly object OutlookLock = new object();


    /// <summary>
    /// Maps the properties and fields of an <see cref="Outlook.AppointmentItem"/> to a list of fields used for further processing. 
    /// Can be used to put together an array for syncing the <see cref="Outlook.AppointmentItem"/> with external data sources.
    /// </summary>
    /// <param name="appointmentItem">The Outlook AppointmentItem to map. Cannot be null.</param>
    /// <param name="fieldMappings">A two-dimensional array where each row defines a mapping between Outlook appointment fields and target system fields.</param>
    /// <param name="orgId">The organization ID associated with the Outlook item.</param>
    /// <param name="orgTableName">The organization's database table name associated with the Outlook item.</param>
    /// <returns>A list of objects representing the mapped fields of the Outlook AppointmentItem.</returns>
    public static async Task<List<object>> MapItemToArray(this Outlook.AppointmentItem appointmentItem,
        string[,] fieldMappings, object orgId, object orgTableName, CancellationToken token)
    {
        return await Task.Run(() =>
        {
            List<object> filteredArray = new List<object>();

            string excludedQueryType =
                QueryType.Frequency.GetName();

            string[,] fieldMappingsFiltered =
                fieldMappings.Exclude(excludedQueryType, 1, 0); //Remove entires with field type Frequency

            int rowCount = fieldMappingsFiltered.GetLength(0);

            for (int i = 0; i < rowCount; i++)
            {
                // Retrieve the Outlook property based on the provided key.
                string olPropertyName = fieldMappingsFiltered[i, 0];

                switch (olPropertyName)
                {
                    //Handle non string
                    case "Organizer":
                        filteredArray.Add(appointmentItem.Organizer);
                        break;

                    case "RequiredAttendees":
                        // The attendee string is passed through GetParticipants together with the
                        // organizer before it is stored.
                        string orgStr = appointmentItem.RequiredAttendees.GetParticipants(appointmentItem.Organizer);

                        filteredArray.Add(orgStr);
                        break;

                    //More could be added like handling rtf formatting etc.
                    case "Subject":
                        filteredArray.Add(appointmentItem.Subject);

                        break;

                    case "Start":
                        // A default Start or End is sent as null so that no placeholder time is
                        // written to the database.
                        if (appointmentItem.Start.CheckIfDefault()) //If default, ignore
                        {
                            filteredArray.Add(null);
                        }
                        else
                        {
                            filteredArray.Add(appointmentItem.Start);
                        }

                        break;

                    case "End":
                        if (appointmentItem.End.CheckIfDefault()) //If default, ignore
                        {
                            filteredArray.Add(null);
                        }
                        else
                        {
                            filteredArray.Add(appointmentItem.End);
                        }

                        break;

                    case "Body":
                        // Trimming keeps leading and trailing whitespace, which the body text can
                        // pick up, from being treated as a changed value.
                        filteredArray.Add(appointmentItem.Body?.Trim());
                        break;

                    default:
                        //Access item property by query
                        object value = appointmentItem.GetValue(olPropertyName);

                        // Null and the empty string are both mapped to null, so the target sees no
                        // difference between a missing field and an empty one.
                        if ((value == null) | Equals(value, string.Empty))
                        {
                            filteredArray.Add(null);
                        }
                        else //Attempt to parse datetime if applicable
                        {
                            // Only values that already are a DateTime are sent as a DateTime;
                            // other values keep their own type. Default dates
                            // become null.
                            if (value is DateTime dateTimeValue)
                            {
                                filteredArray.Add(dateTimeValue.CheckIfDefault() ? null : dateTimeValue);
                            }
                            else
                            {
                                filteredArray.Add(value);
                            }
                        }

                        break;
                }
            }

            // These four trailing values are always appended after the mapped fields, so callers
            // must index them from the end: orgId is at Count - 3 and orgTableName at Count - 1.
            filteredArray.Add(appointmentItem.LastModificationTime);
            filteredArray.Add(orgId);
            filteredArray.Add(appointmentItem.EntryID);
            filteredArray.Add(orgTableName);

            return filteredArray;
        }, token).ConfigureAwait(false);
    }

    /// <summary>
    /// Asynchronously sets the properties of an <see cref="Outlook.AppointmentItem"/> object based on the provided field values and field mappings.
    /// </summary>
    /// <remarks>
    /// This method handles various types of fields, including dates, subjects, and body text. It ensures that 
    /// the values are assigned correctly even for fields that can have multiple options, such as subjects that may contain 
    /// concatenated strings. The method also checks for cancellation requests frequently to allow for responsive behavior in 
    /// UI applications.
    /// </remarks>
    /// <param name="appointmentItem">The <see cref="Outlook.AppointmentItem"/> to which the properties will be applied.</param>
    /// <param name="filteredOlItem">An array of values corresponding to the Outlook item properties to be set.</param>
    /// <param name="fieldMappings">A two-dimensional array that defines how the values in <paramref name="filteredOlItem"/> should be mapped 
    /// to the properties of <see cref="Outlook.AppointmentItem"/>. Each row must contain the Outlook API key and field type.</param>
    /// <param name="token">A cancellation token that can be used to request that the operation be cancelled.</param>
    public static async Task SetOlItemFields(this Outlook.AppointmentItem appointmentItem,
        object[] filteredOlItem, string[,] fieldMappings, CancellationToken token)
    {
        // The lambda is async because of WriteValue and SetUserProperties. The token is checked
        // once per mapping row, so cancellation stops between fields and can leave the item partly
        // updated but unsaved.
        await Task.Run(async () =>
        {
            string excludedQueryType =
                QueryType.Frequency.GetName();

            string[,] fieldMappingsFiltered =
                fieldMappings.Exclude(excludedQueryType, 1, 0); //Remove entires with field type Frequency

            int rowCount = fieldMappingsFiltered.GetLength(0);

            // The index i is used for both the filtered mapping row and filteredOlItem, so the
            // value array must be in the same order as the mappings left after Frequency rows are
            // removed.
            for (int i = 0; i < rowCount; i++)
            {
                token.ThrowIfCancellationRequested();

                // Retrieve the Outlook property based on the provided key.
                string olPropertyName = fieldMappingsFiltered[i, 0];

                switch (olPropertyName)
                {
                    //Handle non string
                    case "RequiredAttendees":
                        appointmentItem.RequiredAttendees = filteredOlItem[i]?.ToString();
                        break;

                    //More could be added like handling rtf formatting etc.
                    case "Subject":

                        // A Subject row of type IsMultiOption is skipped here. Its value reaches
                        // the subject only through the duplicate merge below.
                        if (Equals(fieldMappingsFiltered[i, 1],
                                QueryType.IsMultiOption.GetName()))
                        {
                            break;
                        }

                        // Several mapping rows may target Subject. Their values are combined into
                        // one subject rather than letting the last row overwrite the others.
                        var duplicateIndices = fieldMappingsFiltered.FindDuplicateIndices(olPropertyName, 0, 0);
                        if (!duplicateIndices.Any())
                        {
                            appointmentItem.Subject = filteredOlItem[i]?.ToString();
                            break;
                        }

                        var subjectQuery = string.Empty;
                        var subjectMain = string.Empty;

                        foreach (var duplicate in duplicateIndices)
                        {
                            // Rows whose flag is false supply the query part. Any text after an
                            // existing "||" is dropped, so a subject written by an earlier sync is
                            // not nested again.
                            if (!duplicate.Item2)
                            {
                                string strVal = filteredOlItem[duplicate.Item1]?.ToString();

                                if (!string.IsNullOrWhiteSpace(strVal))
                                {
                                    int index = strVal.IndexOf("||", StringComparison.Ordinal);
                                    if (index >= 0)
                                    {
                                        strVal = strVal.Substring(0, index).Trim();
                                    }
                                }

                                subjectQuery += strVal;
                            }
                            else
                            {
                                subjectMain += filteredOlItem[duplicate.Item1]?.ToString();
                            }
                        }

                        // The subject is built as "query || main". For example, query "A" and main
                        // "B" give "A || B", which the "||" cut above turns back into "A" on the
                        // next pass.
                        appointmentItem.Subject = subjectQuery + " || " + subjectMain;
                        break;

                    case "Start": //Either set Start or just update OrgObservedChange
                        // The value is applied only if it parses and is strictly later than the
                        // Unix epoch. A null value, an unparsable value or one at or before the
                        // epoch keeps the current time.
                        if (!(filteredOlItem[i]?.ToString()).
                                TryGetDateTime("query", out DateTime start) ||
                            !DateTime.Compare(start, Boundaries.UnixEpoch).Equals(1)) //Checks if ignore ST or is null
                        {
                            appointmentItem.Start =
                                appointmentItem.Start.GetDefaultOlTime(); //Dont change
                        }
                        else
                        {
                            appointmentItem.Start = start;
                        }

                        break;
                    case "StartUTC":
                        if (!(filteredOlItem[i]?.ToString()).
                                TryGetDateTime("query", out DateTime startUtc) ||
                            !DateTime.Compare(startUtc, Boundaries.UnixEpoch).Equals(1)) //Checks if ignore ST or is null
                        {
                            appointmentItem.StartUTC =
                                appointmentItem.StartUTC.GetDefaultUtcOlTime(); //Dont change
                        }
                        else
                        {
                            appointmentItem.StartUTC = startUtc;
                        }

                        break;

                    case "StartInStartTimeZone":
                        if (!(filteredOlItem[i]?.ToString()).
                                TryGetDateTime("query", out DateTime startInStartTZ) ||
                            !DateTime.Compare(startInStartTZ, Boundaries.UnixEpoch).Equals(1))
                        {
                            //Checks if ignore ST or is null
                            appointmentItem.StartInStartTimeZone =
                                appointmentItem.StartInStartTimeZone.GetDefaultOlTime(); //Dont change
                        }
                        else
                        {
                            appointmentItem.StartInStartTimeZone = startInStartTZ;
                        }

                        break;

                    case "End":
                        string endStr = filteredOlItem[i]?.ToString();
                        // End is checked against the Start already on the item. For that reason
                        // the Start row must come before End in the mappings, or End is compared
                        // with the old start.
                        DateTime start2 = appointmentItem.Start;

                        // A missing or non-positive range falls back to a 30-minute appointment.
                        // For example, a start of 10:00 with an end of 09:00 gives an end of
                        // 10:30.
                        if (!endStr.TryGetDateTime("query", out DateTime end) || end <= start2)
                        {
                            appointmentItem.End = start2.AddMinutes(30);
                        }
                        else
                        {
                            appointmentItem.End = end;
                        }

                        break;

                    case "EndUTC":
                        string endStr2 = filteredOlItem[i]?.ToString();
                        // As with End, this relies on StartUTC being written earlier in the same
                        // loop.
                        DateTime startUTC = appointmentItem.StartUTC;

                        if (!endStr2.TryGetDateTime("query", out DateTime endUTC) ||
                            endUTC <= startUTC)
                        {
                            appointmentItem.EndUTC = startUTC.AddMinutes(30);
                        }
                        else
                        {
                            appointmentItem.EndUTC = endUTC;
                        }

                        break;

                    case "EndInEndTimeZone":
                        string endStr3 = filteredOlItem[i]?.ToString();
                        DateTime startInStartTZ2 = appointmentItem.StartInStartTimeZone;

                        // The fallback end is worked out from the start time zone value but
                        // written to EndInEndTimeZone. With mixed zones, the 30 minutes are
                        // counted in start-zone terms.
                        if (!endStr3.TryGetDateTime("query", out DateTime endInStartTZ) ||
                            endInStartTZ <= startInStartTZ2)
                        {
                            appointmentItem.EndInEndTimeZone = startInStartTZ2.AddMinutes(30);
                        }
                        else
                        {
                            appointmentItem.EndInEndTimeZone = endInStartTZ;
                        }

                        break;

                    case "Body":
                        appointmentItem.Body = filteredOlItem[i]?.ToString();
                        break;

                    default:
                        //Access item property by query
                        object value = filteredOlItem[i];

                        // If the type column does not parse, fieldType keeps its default enum
                        // value and the row goes through the default branch below.
                        Enum.TryParse<OrgDbFieldTypesEnum>(fieldMappingsFiltered[i, 3], out OrgDbFieldTypesEnum fieldType);

                        switch (fieldType)
                        {
                            case OrgDbFieldTypesEnum.DbImale:
                                (value?.ToString()).TryGetDateTime("query", out DateTime dateTimeValue);
                                await appointmentItem.WriteValue(olPropertyName, dateTimeValue, token); //Allow time updates even on empty date field
                                break;

                            default:
                                // For other types, null or empty values are skipped, so an
                                // existing Outlook value is kept instead of being cleared.
                                if ((value != null) && !Equals(value, string.Empty))
                                {
                                    await appointmentItem.WriteValue(olPropertyName, value, token);
                                }

                                break;
                        }

                        break;
                }
            }

            //Set OrgId and OrgTable properties
            object id = filteredOlItem[filteredOlItem.Length - 3];
            object tableName = filteredOlItem[filteredOlItem.Length - 1];

            await appointmentItem.SetUserProperties(id, tableName, token);
        }, token);
    }

    // Asynchronous method to write values to Outlook properties.
    public static async Task WriteValue(this Outlook.AppointmentItem appointmentItem,
        string propertyName, object value, CancellationToken token)
    {
        await Task.Run(() =>
        {
            // Only existing item properties are written. An unknown name is ignored silently and
            // nothing is added.
            var itemProperty = appointmentItem.ItemProperties.Cast<Outlook.ItemProperty>()
                .FirstOrDefault(p => p.Name == propertyName);
            if (itemProperty != null)
            {
                itemProperty.Value = value;
            }
        }, token).ConfigureAwait(false);
    }


    /// <summary>
    /// Adds or updates user properties for the specified appointment item.
    /// </summary>
    /// <remarks>
    /// This method is designed to be used with user properties in Outlook to store organization-specific data.
    /// If the properties already exist, their values will be updated to reflect the new values.
    /// </remarks>
    /// <param name="appointmentItem">The appointment item to which the user properties will be added or updated.</param>
    /// <param name="id">The organization ID associated with the appointment item.</param>
    /// <param name="tableName">The organization's database table name associated with the appointment item.</param>
    /// <param name="token">The cancellation token to observe while waiting for the task to complete.</param>
    public static async Task SetUserProperties(this Outlook.AppointmentItem appointmentItem,
        object id, object tableName, CancellationToken token)
    {
        await Task.Run(() =>
        {
            // Passing true for AddToFolderFields makes orgID a folder field as well, so it can be
            // used in views and filters. The record id is stored as text, and null becomes a null
            // value.
            appointmentItem.UserProperties.Add
                ("orgID", Outlook.OlUserPropertyType.olText, true).Value = id?.ToString();

            appointmentItem.UserProperties.Add
                ("orgTable", Outlook.OlUserPropertyType.olText, true).Value = tableName?.ToString();
        }, token).ConfigureAwait(false);
    }

    /// <summary>
    /// Asynchronously persists changes made to an Outlook appointment item.
    /// </summary>
    /// <remarks>
    /// This method saves the current state of the appointment item. It should be called when the 
    /// appointment item is no longer needed in the current context.
    /// </remarks>
    /// <param name="appointmentItem">The appointment item to be saved. Cannot be null.</param>
    /// <param name="token">A cancellation token that can be used to cancel the asynchronous operation.</param>
    public static async Task ReleaseSync(this Outlook.AppointmentItem appointmentItem, CancellationToken token)
    {
        await Task.Run(() =>
        {
            // Nothing is persisted until this Save runs. All property writes made beforehand stay
            // only on the in-memory item.
            appointmentItem.Save();
        }, token).ConfigureAwait(false);
    }

    /// <summary>
    /// Retrieves the value of the specified Outlook appointment item field.
    /// </summary>
    public static object? GetValue(this Outlook.AppointmentItem appointmentItem, string query)
    {
        return FindItemProperty(appointmentItem, query)?.Value;
    }

    /// <summary>
    /// Finds a user-defined property of the specified Outlook appointment by its name.
    /// </summary>
    public static Outlook.UserProperty FindUserProperty(this Outlook.AppointmentItem appointmentItem, string name)
    {
        return appointmentItem.UserProperties.Find(name);
    }

    private static Outlook.ItemProperty FindItemProperty(Outlook.AppointmentItem appointmentItem,
        string query)
    {
        Outlook.ItemProperty itemProperty = null;

        if (appointmentItem == null)
        {
            throw new ArgumentNullException(nameof(appointmentItem));
        }

        // Enumerating ItemProperties is serialized with OutlookLock, because these helpers run on
        // thread-pool threads through Task.Run.
        lock (OutlookLock)
        {
            foreach (Outlook.ItemProperty itemProp in appointmentItem.ItemProperties)
            {
                // The match is an exact, case-sensitive ordinal comparison. If nothing matches,
                // null is returned and GetValue gives null.
                if (itemProp.Name.Equals(query))
                {
                    itemProperty = itemProp;
                    break;
                }
            }
        }

        return itemProperty!;
    }
}
