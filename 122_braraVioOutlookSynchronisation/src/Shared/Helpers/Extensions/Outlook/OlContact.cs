/*
 * Converts an Outlook ContactItem to and from a positional value list, guided by a string
 * field-mapping table. The table is first reduced with SysArray.Exclude against the Constant
 * query-type name. MapItemToArray reads one value per remaining row and appends four trailing
 * entries. SetOlItemFields walks the same reduced table, writes the array's values back, and
 * copies two of the trailing entries into user properties. Row order in the reduced table must
 * match array positions in both directions, and ReleaseSync must be called afterwards so the
 * changes are saved.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.Shared.Enums.BraraVio;
using braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.System;
using OrgDbFieldTypesEnum = braraVio.Interop.DbServer.OrgDbFieldTypesEnum;

namespace braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.Outlook
{
    public static class OlContact
    {
        /// <summary>
        /// Only FindItemProperty takes this lock, so it serializes the ItemProperties scans behind
        /// GetValue across the Task.Run threads; WriteValue enumerates without it.
        /// </summary>
        private static readonly object OutlookLock = new object();

        /// <summary>
        /// Builds the list on a worker thread: entry i comes from row i of the reduced mapping,
        /// then four trailing entries follow. For example, three mapped rows give seven entries:
        /// the three values, then LastModificationTime at 3, orgId at 4, EntryID at 5 and
        /// orgTableName at 6.
        /// </summary>
        public static async Task<List<object>> MapItemToArray(this ContactItem contacItem, string[,] fieldMappings, object orgId, object orgTableName, bool isStartedSyncOnOutlook, CancellationToken token)
        {
            return await Task.Run(() =>
            {
                var fieldMappingsFiltered = new List<object>();

                var qtConstant = SysEnum.GetName(QueryType.Constant);
                // SetOlItemFields applies the same filter, which keeps indexes in this list
                // aligned with its loop.
                var filteredArray = SysArray.Exclude(fieldMappings, qtConstant, 1, 0);

                //add filtered object
                var length = filteredArray.GetLength(0);
                for (var i = 0; i < length; i++)
                {
                    // Column 0 holds the Outlook field name; it selects a typed property below or,
                    // for any other name, a lookup by ItemProperty name.
                    var field = filteredArray[i, 0];
                    switch (field)
                    {
                        case "CompanyName":
                            fieldMappingsFiltered.Add(contacItem.CompanyName);
                            break;

                        case "BusinessAddressStreet":
                            fieldMappingsFiltered.Add(contacItem.BusinessAddressStreet);
                            break;

                        case "BusinessAddressPostalCode":
                            fieldMappingsFiltered.Add(contacItem.BusinessAddressPostalCode);
                            break;

                        case "BusinessAddressCity":
                            fieldMappingsFiltered.Add(contacItem.BusinessAddressCity);
                            break;

                        case "BusinessHomePage":
                            fieldMappingsFiltered.Add(contacItem.BusinessHomePage);
                            break;

                        case "BusinessTelephoneNumber":
                            fieldMappingsFiltered.Add(contacItem.BusinessTelephoneNumber);
                            break;

                        case "Business2TelephoneNumber":
                            fieldMappingsFiltered.Add(contacItem.Business2TelephoneNumber);
                            break;

                        case "BusinessFaxNumber":
                            fieldMappingsFiltered.Add(contacItem.BusinessFaxNumber);
                            break;

                        case "Email1Address":
                            // The e-mail is stored as the result of ToSmtpAddress, given the
                            // item's Application, rather than the raw Email1Address string.
                            var smtAddress = contacItem.Email1Address.ToSmtpAddress(contacItem.Application);
                            fieldMappingsFiltered.Add(smtAddress);

                            break;

                        case "Body":
                            fieldMappingsFiltered.Add(contacItem.Body);
                            break;

                        case "FirstName":
                            fieldMappingsFiltered.Add(contacItem.FirstName);
                            break;

                        case "LastName":
                            fieldMappingsFiltered.Add(contacItem.LastName);
                            break;

                        case "Birthday":
                             // A birthday that CheckIfDefault flags is sent as null instead of the
                             // date itself.
                             if(contacItem.Birthday.CheckIfDefault())
                            {
                                fieldMappingsFiltered.Add(null);
                            }
                            else
                            {
                                fieldMappingsFiltered.Add(contacItem.Birthday);
                            }

                            break;

                        case "JobTitle":
                            fieldMappingsFiltered.Add(contacItem.JobTitle);

                            break;

                        case "MobileTelephoneNumber":
                            fieldMappingsFiltered.Add(contacItem.MobileTelephoneNumber);

                            break;
                        case "HomeTelephoneNumber":
                            fieldMappingsFiltered.Add(contacItem.HomeTelephoneNumber);

                            break;
                        default:
                            // When no ItemProperty has this name, GetValue returns null. Null and
                            // empty values are still added so later positions do not shift.
                            var value = GetValue(contacItem, field);
                            if (value != null && !Equals(value, string.Empty))
                            {
                                // Only a value that already is a DateTime is sent as a DateTime;
                                // other values keep their own type. A default date becomes null,
                                // as with Birthday.
                                if (value is DateTime tmp)
                                {
                                    if (tmp.CheckIfDefault())
                                    {
                                        fieldMappingsFiltered.Add(null);
                                    }
                                    else
                                    {
                                        fieldMappingsFiltered.Add(tmp);
                                    }
                                }

                                else
                                    fieldMappingsFiltered.Add(value);
                            }
                            else
                            {
                                fieldMappingsFiltered.Add(value);
                            }

                            break;
                    }
                }

                // SetOlItemFields reads the orgId and table name back from these slots as Length-3
                // and Length-1, so this order of the four appends must stay fixed.
                fieldMappingsFiltered.Add(contacItem.LastModificationTime);
                fieldMappingsFiltered.Add(orgId);
                fieldMappingsFiltered.Add(contacItem.EntryID);
                fieldMappingsFiltered.Add(orgTableName);

                return fieldMappingsFiltered;
            }, token);
        }

        /// <summary>
        /// Writes filteredOlItem[i] into the field named by row i of the reduced mapping. The array
        /// must hold at least one entry per row plus the trailing slots read at the end. Nothing is
        /// saved here; ReleaseSync does that.
        /// </summary>
        public static async Task SetOlItemFields(this ContactItem contacItem, object[] filteredOlItem, string[,] fieldMappings, bool isStartedSyncOnOutlook, CancellationToken token)
        {
            await Task.Run(async () =>
            {
                var qtConstant = SysEnum.GetName(QueryType.Constant);
                var fieldMappingsFiltered = SysArray.Exclude(fieldMappings, qtConstant, 1, 0);

                var length = fieldMappingsFiltered.GetLength(0);
                for (var i = 0; i < length; i++)
                {
                    // Cancellation is checked before each field, so a cancelled run can leave the
                    // item partly updated and unsaved.
                    token.ThrowIfCancellationRequested();

                    // Because value is dynamic, assigning it to the typed COM setters binds at run
                    // time, and a type that does not fit fails only when that row is reached.
                    dynamic value = filteredOlItem[i];
                    var query = fieldMappingsFiltered[i, 0];
                    switch (query)
                    {
                        case "CompanyName":
                            contacItem.CompanyName = value;
                            break;

                        case "BusinessAddressStreet":
                            contacItem.BusinessAddressStreet = value;
                            break;

                        case "BusinessAddressPostalCode":
                            contacItem.BusinessAddressPostalCode = value;
                            break;

                        case "BusinessAddressCity":
                            contacItem.BusinessAddressCity = value;
                            break;

                        case "BusinessHomePage":
                            // The write is skipped when both the current home page and the
                            // incoming value are null or empty. The other string fields are
                            // assigned even when the incoming value is empty.
                            if (string.IsNullOrEmpty(contacItem.BusinessHomePage) && (value == null || Equals(value, string.Empty)))
                            {
                                break;
                            }
                            contacItem.BusinessHomePage = value;
                            break;

                        case "BusinessTelephoneNumber":
                            contacItem.BusinessTelephoneNumber = value;
                            break;

                        case "Business2TelephoneNumber":
                            contacItem.Business2TelephoneNumber = value;
                            break;

                        case "BusinessFaxNumber":
                            contacItem.BusinessFaxNumber = value;
                            break;

                        case "Email1Address":
                            contacItem.Email1Address = value;
                            break;
                        
                        case "Body":
                            contacItem.Body = value;
                            break;

                        case "FirstName":
                            contacItem.FirstName = value;
                            break;

                        case "LastName":
                            contacItem.LastName = value;
                            break;

                        case "Birthday":
                        {
                            string birthdayStr = value?.ToString();
                            // The parse result is ignored; Birthday receives birthdayResult
                            // whether or not the string parsed.
                            birthdayStr.TryGetDateTime("Birthday", out var birthdayResult);
                            contacItem.Birthday = birthdayResult;
                            break;
                        }

                        case "JobTitle":
                            contacItem.JobTitle = value;
                            break;

                        case "MobileTelephoneNumber":
                            contacItem.MobileTelephoneNumber = value;
                            break;

                        case "HomeTelephoneNumber":
                            contacItem.HomeTelephoneNumber = value;
                            break;
                        
                        default:
                            object obj = value;
                            // Column 3 names the database field type. If Enum.TryParse fails, type
                            // is the enum's zero value and the switch routes it like any other
                            // value.
                            var fieldTypeStr = fieldMappingsFiltered[i, 3];
                            Enum.TryParse(fieldTypeStr, out OrgDbFieldTypesEnum type);
                            switch (type)
                            {
                                case OrgDbFieldTypesEnum.Datum:
                                {
                                    var dateTimeStr = obj?.ToString();
                                    // As with Birthday, the parsed date is written whatever
                                    // TryGetDateTime returns.
                                    dateTimeStr.TryGetDateTime("query", out var dateTimeResult);
                                    await WriteValue(contacItem, query, dateTimeResult, token);
                                    break;
                                }
                                case OrgDbFieldTypesEnum.Bool:
                                case OrgDbFieldTypesEnum.Byte:
                                case OrgDbFieldTypesEnum.Text:
                                case OrgDbFieldTypesEnum.Real:
                                default:
                                    // Null or empty values for non-date custom fields are not
                                    // written, so an existing Outlook value is left unchanged.
                                    if (obj == null || Equals(obj, string.Empty))
                                    {
                                        break;
                                    }
                                    await WriteValue(contacItem, query, obj, token);

                                    break;
                            }
                            break;
                    }
                }

                // These slots follow MapItemToArray's trailing layout: Length-3 is the orgId and
                // Length-1 the table name. Length-2 (EntryID) and Length-4 (modification time) are
                // not read back.
                var id = filteredOlItem[filteredOlItem.Length - 3];
                var tableName = filteredOlItem[filteredOlItem.Length - 1];
                await SetUserProperties(contacItem, id, tableName, token);
            }, token);
        }

        /// <summary>
        /// Adds two text user properties, "orgID" and "orgTable", with the Add flag that also puts
        /// them in the folder's fields. Values are stored as strings, and a null argument stores
        /// null.
        /// </summary>
        public static async Task SetUserProperties(this ContactItem olContact, object id, object tableName, CancellationToken token)
        {
            await Task.Run(() =>
            {
                //id
                var copItemIdProp = olContact.UserProperties.Add("orgID", OlUserPropertyType.olText, true);
                copItemIdProp.Value = id?.ToString();

                //table
                var copItemTableProp = olContact.UserProperties.Add("orgTable", OlUserPropertyType.olText, true);
                copItemTableProp.Value = tableName?.ToString();
            }, token).ConfigureAwait(false);
        }

        #region Release COM
        /// <summary>
        /// Persists every change made by SetOlItemFields, WriteValue and SetUserProperties on this
        /// item by calling Save on a worker thread.
        /// </summary>
        public static async Task ReleaseSync(this ContactItem olContact, CancellationToken token)
        {
            await Task.Run(() =>
            {
                olContact.Save();
            }, token).ConfigureAwait(false);
        }
        #endregion

        /// <summary>
        /// Sets the first ItemProperty whose Name equals query exactly (case-sensitive). If no
        /// property matches, nothing is written and no error is raised.
        /// </summary>
        public static async Task WriteValue(this ContactItem olContact, string query, object value, CancellationToken token)
        {
            await Task.Run(() =>
            {
                var property = olContact.ItemProperties.Cast<ItemProperty>().FirstOrDefault(p => p.Name == query);
                if (property != null)
                {
                    property.Value = value;
                }
            },token).ConfigureAwait(false);
        }

        /// <summary>
        /// Runs synchronously on the caller's thread. It returns null both when no property matches
        /// and when the property's value is null.
        /// </summary>
        public static object GetValue(this ContactItem olContact, string query)
        {
            var property = FindItemProperty(olContact, query);
            return property?.Value;
        }


        /// <summary>
        /// Returns whatever UserProperties.Find gives for this name, for example the "orgID" or
        /// "orgTable" entries added by SetUserProperties.
        /// </summary>
        public static UserProperty FindUserProperty(this ContactItem olContact, string name)
        {
            return olContact.UserProperties.Find(name);
        }

        /// <summary>
        /// Does a linear, case-sensitive scan of ItemProperties under OutlookLock and stops at the
        /// first matching name. A null item throws ArgumentNullException before the lock is taken.
        /// </summary>
        private static ItemProperty FindItemProperty(ContactItem contactItem, string query)
        {
            ItemProperty itemProp = null;

            if (contactItem == null)
                throw new ArgumentNullException("contactItem");

            lock(OutlookLock)
            {
                foreach (ItemProperty prop in contactItem.ItemProperties)
                {
                    if (prop.Name.Equals(query))
                    {
                        itemProp = prop;
                        break;
                    }
                }
            }

            return itemProp;
        }
    }
}
