using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using braraVio.Outlook.Synchronisation.API.Enums.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using Microsoft.Office.Interop.Outlook;
using braraVio.Interop.DbServer;

namespace braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.Outlook;

/// <summary>
///     Contains methods to deal with <see cref="ContactItem" /> instances from Outlook.
/// </summary>
public static class OlContact
{
    /// <summary>
    ///     Is used to lock the real Outlook items from simultaneous requests.
    /// </summary>
    private static readonly object OutlookLock = new();
    /// <summary>
    ///     Takes an Outlook <see cref="ContactItem" /> and creates a <see cref="System.Object" /> array where every item is
    ///     filled with a value from <paramref name="contacItem" />.<br />
    ///     The mapping from <see cref="ContactItem" /> properties and the resulting array is defined in
    ///     <paramref name="fieldMappings" />.
    /// </summary>
    /// <param name="contacItem">The Outlook item you want to map to an <see cref="System.Object" /> array.</param>
    /// <param name="fieldMappings">The definition on how to map from <paramref name="contacItem" /> to an array.</param>
    /// <param name="orgId">
    ///     Id of the <see cref="ContactItem" /> in org-Tools database.<br />
    ///     See <see cref="braraVio.Outlook.Synchronisation.API.Structs.Sync.Enums.ContactLocalProperties.OrgId" />.
    /// </param>
    /// <param name="orgTableName">
    ///     The org-Tools table in database the <see cref="ContactItem" /> is stored.<br />
    ///     See <see cref="braraVio.Outlook.Synchronisation.API.Structs.Sync.Enums.ContactLocalProperties.OrgTableName" />
    /// </param>
    /// <param name="factory"></param>
    /// <param name="token">Allows for cancellation of the asynchronous operation.</param>
    /// <returns>An <see cref="System.Object" /> array with everything mapped from <paramref name="contacItem" />.</returns>
    public static async Task<List<object>> MapItemToArray(
        this ContactItem contacItem, string[,] fieldMappings, object orgId, object orgTableName, IInstanceFactory factory,
        CancellationToken token)
    {
        // Each mapped field adds exactly one entry, so for n filtered rows the list holds n + 4
        // items. For example, 5 rows give 9 items.
        return await Task.Run(async () =>
        {
            var result = new List<object>();
            var queryColIdentifier = QueryType.InField.GetName();
            // The query column is excluded before indexing, so positions in the result line up
            // with the filtered rows, not with the raw fieldMappings. SetOlItemFields filters the
            // same way, which keeps both directions in step.
            var fieldMappingsFiltered = fieldMappings.Exclude(queryColIdentifier);
            var fieldMappingsLength = fieldMappingsFiltered.GetLength(0);

            for (var i = 0; i < fieldMappingsLength; i++)
            {
                var field = fieldMappingsFiltered[i, 0];

                switch (field)
                {
                    case "CompanyName":
                        result.Add(contacItem.CompanyName);
                        break;
                    case "BusinessAddressStreet":
                        result.Add(contacItem.BusinessAddressStreet);
                        break;
                    case "BusinessAddressPostalCode":
                        result.Add(contacItem.BusinessAddressPostalCode);
                        break;
                    case "BusinessAddressCity":
                        result.Add(contacItem.BusinessAddressCity);
                        break;
                    case "BusinessHomePage":
                        result.Add(contacItem.BusinessHomePage);
                        break;
                    case "BusinessTelephoneNumber":
                        result.Add(contacItem.BusinessTelephoneNumber);
                        break;
                    case "Business2TelephoneNumber":
                        result.Add(contacItem.Business2TelephoneNumber);
                        break;
                    case "BusinessFaxNumber":
                        result.Add(contacItem.BusinessFaxNumber);
                        break;
                    case "Email1Address":
                        // The stored address is resolved to an SMTP address through the item's
                        // Application before export, rather than copied raw.
                        var dbMail = await contacItem.Email1Address.ToSmtpAddressAsync(contacItem.Application, factory);
                        result.Add(dbMail);
                        break;
                    case "Body":
                        result.Add(contacItem.Body);
                        break;
                    case "FirstName":
                        result.Add(contacItem.FirstName);
                        break;
                    case "LastName":
                        result.Add(contacItem.LastName);
                        break;
                    case "Birthday":
                    {
                        // A birthday still holding the default value is sent as null, so the
                        // database receives no value instead of a placeholder date.
                        if (contacItem.Birthday.CheckIfDefault())
                        {
                            result.Add(null);
                        }
                        else
                        {
                            result.Add(contacItem.Birthday);
                        }

                        break;
                    }
                    case "JobTitle":
                        result.Add(contacItem.JobTitle);
                        break;
                    case "MobileTelephoneNumber":
                        result.Add(contacItem.MobileTelephoneNumber);
                        break;
                    case "HomeTelephoneNumber":
                        result.Add(contacItem.HomeTelephoneNumber);
                        break;
                    default:
                    {
                        var olResult = contacItem.GetValue(field);

                        // Null and empty string are passed through unchanged, so they never reach
                        // the date parsing below.
                        if (olResult != null && !Equals(olResult, string.Empty))
                        {
                            // Only a custom property that already is a DateTime is sent as a
                            // DateTime; other values keep their own type.
                            if (olResult is DateTime dateTimeResult)
                            {
                                // Default dates become null, matching the Birthday handling.
                                if (dateTimeResult.CheckIfDefault())
                                {
                                    result.Add(null);
                                }
                                else
                                {
                                    result.Add(dateTimeResult);
                                }
                            }
                            else
                                //field is something else, no further preparation needed
                            {
                                result.Add(olResult);
                            }
                        }
                        else
                        {
                            result.Add(olResult);
                        }

                        break;
                    }
                }
            }

            // The four trailing values must stay in this order: SetOlItemFields reads the id at
            // Length - 3 and the table name at Length - 1. LastModificationTime sits just before
            // them, so it lands at Length - 4.
            result.Add(contacItem.LastModificationTime);

            result.Add(orgId);
            result.Add(contacItem.EntryID); // Id
            result.Add(orgTableName);
            return result;
        }, token);
    }

    /// <summary>
    ///     Takes an Outlook <see cref="ContactItem" /> and fills it with values from the
    ///     <paramref name="filteredOlItem" /> array. Mapping is done as defined by <paramref name="fieldMappings" />.
    /// </summary>
    /// <param name="contacItem"><see cref="ContactItem" /> you want to fill with values from <paramref name="filteredOlItem" />.</param>
    /// <param name="filteredOlItem">
    ///     The <see cref="System.Object" /> array with the values you want to use to fill the
    ///     <paramref name="contacItem" />.
    /// </param>
    /// <param name="fieldMappings">The definition on how to interpret and/or convert the <paramref name="filteredOlItem" />.</param>
    /// <param name="token">Allows for cancellation of the asynchronous operation</param>
    public static async Task SetOlItemFields(this ContactItem contacItem, object[] filteredOlItem, string[,] fieldMappings,
        CancellationToken token)
    {
        await Task.Run(async () =>
        {
            var queryColIdentifier = QueryType.InField.GetName();
            var fieldMappingsFiltered = fieldMappings.Exclude(queryColIdentifier);
            var fieldMappingsLength = fieldMappingsFiltered.GetLength(0);

            for (var i = 0; i < fieldMappingsLength; i++)
            {
                token.ThrowIfCancellationRequested();

                // The array is indexed by the position in the filtered mapping, so filteredOlItem
                // must list values in the same order as the rows left after excluding the query
                // column. Any extra trailing entries are ignored here.
                dynamic item = filteredOlItem[i];
                var field = fieldMappingsFiltered[i, 0];

                //Field mapping
                switch (field)
                {
                    case "CompanyName":
                        contacItem.CompanyName = item;
                        break;
                    case "BusinessAddressStreet":
                        contacItem.BusinessAddressStreet = item;
                        break;
                    case "BusinessAddressPostalCode":
                        contacItem.BusinessAddressPostalCode = item;
                        break;
                    case "BusinessAddressCity":
                        contacItem.BusinessAddressCity = item;
                        break;
                    case "BusinessHomePage":
                        // When the home page is already blank and the incoming value is null or
                        // empty, the setter is not called at all. Any other pairing is assigned,
                        // so a set home page can still be cleared.
                        if (string.IsNullOrEmpty(contacItem.BusinessHomePage) && (item == null || Equals(item, string.Empty)))
                            break;
                        contacItem.BusinessHomePage = item;
                        break;
                    case "BusinessTelephoneNumber":
                        contacItem.BusinessTelephoneNumber = item;
                        break;
                    case "Business2TelephoneNumber":
                        contacItem.Business2TelephoneNumber = item;
                        break;
                    case "BusinessFaxNumber":
                        contacItem.BusinessFaxNumber = item;
                        break;
                    case "Email1Address":
                        contacItem.Email1Address = item;
                        break;
                    case "Body":
                        contacItem.Body = item;
                        break;
                    case "FirstName":
                        contacItem.FirstName = item;
                        break;
                    case "LastName":
                        contacItem.LastName = item;
                        break;
                    case "Birthday":
                        ((string)item?.ToString()).TryGetDateTime("Birthday", out var dateTime);
                        contacItem.Birthday = dateTime;
                        break;
                    case "JobTitle":
                        contacItem.JobTitle = item;
                        break;
                    case "MobileTelephoneNumber":
                        contacItem.MobileTelephoneNumber = item;
                        break;
                    case "HomeTelephoneNumber":
                        contacItem.HomeTelephoneNumber = item;
                        break;
                    default:
                        object result = item;
                        // Column 3 of the mapping row holds the database field type name. If it
                        // fails to parse, type keeps the enum's default value and the value is
                        // written unchanged unless empty.
                        Enum.TryParse(fieldMappingsFiltered[i, 3], out OrgDbFieldTypesEnum type);

                        switch (type)
                        {
                            case OrgDbFieldTypesEnum.orgFieldDate:
                            {
                                // A null value is passed on as a null string: for it, as for an
                                // empty one, TryGetDateTime gives the placeholder date
                                // Boundaries.DefaultOlDateTime, and that is written. A text that
                                // is no date throws.
                                ((string)result?.ToString()).TryGetDateTime("query", out var dtResult);
                                await contacItem.WriteValue(field, dtResult, token);
                                break;
                            }
                            default:
                            {
                                // Null or empty values are skipped, so an existing custom property
                                // keeps its old content instead of being cleared.
                                if (result != null && !Equals(result, string.Empty))
                                {
                                    await contacItem.WriteValue(field, result, token);
                                }

                                break;
                            }
                        }

                        break;
                }
            }

            // The last three entries follow MapItemToArray's tail layout (orgId, EntryID,
            // orgTableName), so Length - 3 is the org id and Length - 1 the table name. A shorter
            // array, or one built without that tail, makes these indexes pick mapped field values
            // instead.
            var id = filteredOlItem[filteredOlItem.Length - 3];
            var tableName = filteredOlItem[filteredOlItem.Length - 1];
            await contacItem.SetUserProperties(id, tableName, token);
        }, token);
    }

    /// <summary>
    ///     Sets the necessary user-defined properties needed for synchronization.
    /// </summary>
    /// <param name="olContact"><see cref="ContactItem" /> you want to set the synchronization properties on.</param>
    /// <param name="id">Id of the dataset in the org-Tools database the <paramref name="olContact" /> is mapped to.</param>
    /// <param name="tableName">Table name in the org-Tools database the <paramref name="olContact" /> is mapped to.</param>
    /// <param name="token">
    ///     Is used to communicate a possible cancellation request. Actual handling of the cancellation is the
    ///     responsibility of the call-site.
    /// </param>
    public static async Task SetUserProperties(this ContactItem olContact, object id, object tableName, CancellationToken token)
    {
        await Task.Run(() =>
        {
            // Both properties are added with the text type, so numeric ids are stored as strings.
            // A null id or table gives a null value.
            olContact.UserProperties.Add("orgID", OlUserPropertyType.olText, true).Value = id?.ToString();
            olContact.UserProperties.Add("orgTable", OlUserPropertyType.olText, true).Value = tableName?.ToString();
        }, token).ConfigureAwait(false);
    }

    /// <summary>
    ///     Triggers a SAVE operation on <paramref name="olContact" />.
    /// </summary>
    /// <param name="olContact"><see cref="ContactItem" /> you want to release.</param>
    /// <param name="token">Allows for cancellation of the asynchronous operation.</param>
    public static async Task ReleaseSync(this ContactItem olContact, CancellationToken token)
    {
        // Nothing is persisted until this runs. Field writes and user properties only change the
        // in-memory item.
        await Task.Run(() => { olContact.Save(); }, token).ConfigureAwait(false);
    }

    /// <summary>
    ///     Writes a value to an existing <see cref="ItemProperty" /> based on its name.
    /// </summary>
    /// <param name="olContact"><see cref="ContactItem" /> you want to work on.</param>
    /// <param name="query"><see cref="ItemProperty" />.Name you want to search for.</param>
    /// <param name="value">The value you want to write.</param>
    /// <param name="token">Allows for cancellation of the asynchronous operation.</param>
    public static async Task WriteValue(this ContactItem olContact, string query, object value, CancellationToken token)
    {
        await Task.Run(() =>
        {
            // The name comparison is exact and case-sensitive. If no property matches, the value
            // is silently dropped. This search does not take OutlookLock, unlike FindItemProperty.
            var prop = olContact.ItemProperties.Cast<ItemProperty>().FirstOrDefault(p => p.Name == query);
            if (prop != null) prop.Value = value;
        }, token).ConfigureAwait(false);
    }

    /// <summary>
    ///     Gets the value of an <see cref="ItemProperty" /> in <paramref name="olContact" /> specified by the name
    ///     <paramref name="query" />.
    /// </summary>
    /// <param name="olContact"></param>
    /// <param name="query"></param>
    /// <returns><see cref="ItemProperty" />.Value if found, otherwise <see langword="null" />.</returns>
    public static object GetValue(this ContactItem olContact, string query)
    {
        var prop = FindItemProperty(olContact, query);
        return prop?.Value;
    }

    /// <summary>
    ///     Wraps a call to <see cref="UserProperties" />.Find method.
    /// </summary>
    /// <param name="olContact"></param>
    /// <param name="name"></param>
    /// <returns></returns>
    public static UserProperty FindUserProperty(this ContactItem olContact, string name)
    {
        // The result of the underlying Find call is passed through unchanged, so this method adds
        // no null handling of its own.
        return olContact.UserProperties.Find(name);
    }

    /// <summary>
    ///     Finds the <see cref="ItemProperty" /> of an <see cref="ContactItem" /> based on the property name.
    /// </summary>
    /// <param name="contactItem"><see cref="ContactItem" /> to search in.</param>
    /// <param name="query">The property name of the <see cref="ItemProperty" /> to search for.</param>
    /// <returns><see cref="ItemProperty" /> if found, otherwise <see langword="null" />.</returns>
    private static ItemProperty FindItemProperty(ContactItem contactItem, string query)
    {
        ItemProperty result = null;
        var lockTaken = false;

        try
        {
            if (contactItem == null) throw new ArgumentNullException(nameof(contactItem));

            // The lock is taken only after the null check, so lockTaken stays false on that path
            // and the finally block does not release a lock that was never held.
            Monitor.Enter(OutlookLock, ref lockTaken);

            // The first property with an exactly matching name wins. Equals throws if query is
            // null while a property exists.
            foreach (ItemProperty itemProperty in contactItem.ItemProperties)
                if (itemProperty.Name.Equals(query))
                {
                    result = itemProperty;
                    break;
                }
        }
        finally
        {
            if (lockTaken) Monitor.Exit(OutlookLock);
        }

        return result;
    }
}
