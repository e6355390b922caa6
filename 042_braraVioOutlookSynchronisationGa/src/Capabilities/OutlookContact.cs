/*
 * Wraps one Outlook contact item so the synchronisation layer can ask for its fields by name,
 * export it as a row, and find the folder it lives in. The constructor reads the orgID and
 * orgTable user properties once. BeginQuery must run before Query or RespondsTo: it reads each
 * field named by the import type's mappings and stores a delegate per lowercased name that returns
 * that stored value. EndQuery empties those delegates again. RetrieveOlItems appends one mapped
 * row to OlItems, and Dispose releases the COM item, after which members that read the contact
 * cannot be used.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Media;
using Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.API.Enums.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.Outlook;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using System.Windows;
using System.Windows.Media.Imaging;

namespace braraVio.Outlook.Synchronisation.Gateways.Capabilities
{
    internal sealed class OutlookContact : BaseFileable, IFileable, braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Queries.IQueryable, IDisposable, IOutlookContact
    {
        #region Private Members

        /// <summary>
        /// Set only by the two-argument constructor; Dispose releases it and sets it to null.
        /// </summary>
        private ContactItem _contact;
        private bool _isDisposed;
        /// <summary>
        /// Static, so every instance shares one icon that is loaded from the resource stream the
        /// first time it is needed.
        /// </summary>
        private static BitmapImage _image;

        #endregion



        #region ctors

        /// <summary>
        /// Leaves _contact null; such an instance can still wrap real items through CreateItem,
        /// which passes its factory on.
        /// </summary>
        public OutlookContact(IInstanceFactory factory) : base(factory)
        {
        }

        public OutlookContact(ContactItem contact, IInstanceFactory factory) : this(factory)
        {
            _contact = contact;
            // A user property missing on the item yields null through ?., and an empty value is
            // turned into null too, so OrgId is either a non-empty string or null.
            string orgId = contact.UserProperties["orgID"]?.Value;
            OrgId = string.IsNullOrEmpty(orgId) ? null : orgId;
            var orgTableName = contact.UserProperties["orgTable"]?.Value;
            OrgTableName = string.IsNullOrEmpty(orgTableName) ? null : orgTableName;
        }

        /// <summary>
        /// Dispose(bool) does not look at its flag, so the COM item is released here as well when
        /// Dispose was never called.
        /// </summary>
        ~OutlookContact()
        {
            Dispose(false);
        }

        #endregion



        #region Overridden Properties

        public override string DataType => "braraVio.Contact";
        public override ImageSource Image
        {
            get
            {
                if (_image != null)
                    return _image;

                var stream = System.Windows.Application.GetResourceStream(new Uri("/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/contact_16_1.png", UriKind.RelativeOrAbsolute));
                // If the resource cannot be found, this returns the still-null field, and the next
                // call tries to load it again.
                if (stream == null)
                    return _image;

                _image = new BitmapImage();
                _image.BeginInit();
                _image.StreamSource = stream.Stream;
                _image.EndInit();

                return _image;
            }
        }
        /// <summary>
        /// Read from the COM item on every call, not cached.
        /// </summary>
        public override string Text => _contact.FullName;

        #endregion

        #region Overridden Methods

        public override async Task BeginQuery(object importType)
        {
            // Any argument that is not an ImportType, null included, is rejected with
            // ArgumentException before any responses are built.
            if (!(importType is ImportType type))
            {
                throw new ArgumentException(nameof(importType));
            }

            await ComposeQueryResponses(type).ConfigureAwait(false);
        }

        public override void EndQuery()
        {
            ClearQueryResponses();
        }

        public override async Task<object> Query(string key)
        {
            // Keys are stored lowercased, so "CompanyName" and "companyname" find the same
            // delegate; a name that the last BeginQuery did not register throws
            // KeyNotFoundException instead of returning null.
            var innerKey = key.ToLower();
            if (Responses.TryGetValue(innerKey, out var value))
            {
                return await value();
            }
            else
            {
                throw new KeyNotFoundException(innerKey);
            }
        }

        /// <summary>
        /// The index takes no part; the answer is the same as Query(key).
        /// </summary>
        public override async Task<object> Query(string key, int index)
        {
            return await Query(key);
        }

        /// <summary>
        /// True only for names registered by the last BeginQuery, and false for every name after
        /// EndQuery.
        /// </summary>
        public override bool RespondsTo(string key)
        {
            return Responses.ContainsKey(key.ToLower());
        }



        public void Dispose()
        {
            //
            // Cleanup
            Dispose(true);
            //
            // Suppress Garbage collection
            GC.SuppressFinalize(this);
        }



        /// <summary>
        /// Each call appends one more row, so calling it twice lists this contact twice in OlItems.
        /// </summary>
        public override async Task RetrieveOlItems(string[,] fieldMappings, CancellationToken token)
        {
            await AddOlItem(fieldMappings, token);
        }

        public override Folder GetCurrentFolder()
        {
            // Climbs Parent links until it reaches a Folder, because an item's direct parent need
            // not be a folder itself.
            var parent = _contact.Parent;
            while (!(parent is Folder))
            {
                parent = parent.Parent;
            }

            return parent as Folder;
        }

        #endregion



        #region Implemented Interfaces

        #region IFileable

        public IOutlookContact CreateItem(ContactItem item)
        {
            // The new wrapper reads the item's orgID and orgTable properties in its constructor
            // and shares this instance's factory.
            return new OutlookContact(item, Factory);
        }

        #endregion

        #endregion



        #region Private Methods
        /// <summary>
        /// Set the mapping dependency
        /// Maps the protected properties with the relevant interface method
        /// </summary>
        private async Task ComposeQueryResponses(ImportType importType)
        {
            // Clearing first means a second BeginQuery replaces the earlier responses instead of
            // merging with them.
            if (Responses.Any())
                Responses.Clear();

            foreach (var mapping in importType.FieldMappings)
            {
                var query = mapping.Query;
                var key = query.ToLowerInvariant();

                // The switch matches the exact-case name while the key is lowercased, so a mapping
                // spelled "companyname" falls to the default branch and is read through GetValue.
                switch (query)
                {
                    case "CompanyName":
                        {
                            // The value is read now and captured by the lambda, so later Query
                            // calls return this snapshot even if the contact changes afterwards.
                            var value = _contact.CompanyName;
                            Responses[key] = () => Task.FromResult((object)value);
                            break;
                        }
                    case "BusinessAddressStreet":
                        {
                            var value = _contact.BusinessAddressStreet;
                            Responses[key] = () => Task.FromResult((object)value);
                            break;
                        }
                    case "BusinessAddressPostalCode":
                        {
                            var value = _contact.BusinessAddressPostalCode;
                            Responses[key] = () => Task.FromResult((object)value);
                            break;
                        }
                    case "BusinessAddressCity":
                        {
                            var value = _contact.BusinessAddressCity;
                            Responses[key] = () => Task.FromResult((object)value);
                            break;
                        }
                    case "BusinessHomePage":
                        {
                            var value = _contact.BusinessHomePage;
                            Responses[key] = () => Task.FromResult((object)value);
                            break;
                        }
                    case "BusinessTelephoneNumber":
                        {
                            var value = _contact.BusinessTelephoneNumber;
                            Responses[key] = () => Task.FromResult((object)value);
                            break;
                        }
                    case "Business2TelephoneNumber":
                        {
                            var value = _contact.Business2TelephoneNumber;
                            Responses[key] = () => Task.FromResult((object)value);
                            break;
                        }
                    case "BusinessFaxNumber":
                        {
                            var value = _contact.BusinessFaxNumber;
                            Responses[key] = () => Task.FromResult((object)value);
                            break;
                        }
                    case "Email1Address":
                        {
                            // The only case that awaits during composition: the address is
                            // converted once here, and Query later hands back the stored result.
                            var smtp = await _contact.Email1Address.ToSmtpAddressAsync(_contact.Application, Factory)
                                .ConfigureAwait(false);
                            Responses[key] = () => Task.FromResult((object)smtp);
                            break;
                        }
                    case "Body":
                        {
                            var value = _contact.Body;
                            Responses[key] = () => Task.FromResult((object)value);
                            break;
                        }
                    case "FirstName":
                        {
                            var value = _contact.FirstName;
                            Responses[key] = () => Task.FromResult((object)value);
                            break;
                        }
                    case "LastName":
                        {
                            var value = _contact.LastName;
                            Responses[key] = () => Task.FromResult((object)value);
                            break;
                        }
                    case "Birthday":
                        {
                            object value;
                            // A birthday for which CheckIfDefault holds is answered as null; any
                            // other birthday is answered as a boxed DateTime.
                            value = _contact.Birthday.CheckIfDefault() ? null : _contact.Birthday;
                            Responses[key] = () => Task.FromResult(value);
                            break;
                        }
                    case "JobTitle":
                        {
                            var value = _contact.JobTitle;
                            Responses[key] = () => Task.FromResult((object)value);
                            break;
                        }
                    case "MobileTelephoneNumber":
                        {
                            var value = _contact.MobileTelephoneNumber;
                            Responses[key] = () => Task.FromResult((object)value);
                            break;
                        }
                    case "HomeTelephoneNumber":
                        {
                            var value = _contact.HomeTelephoneNumber;
                            Responses[key] = () => Task.FromResult((object)value);
                            break;
                        }
                    default:
                        {
                            //
                            // Get Value
                            var queryValue = _contact.GetValue(query);
                            object finalValue;
                            // Null and empty strings pass through unchanged; a value that parses
                            // as a date is answered as that date (a default date as null), any
                            // other value as it is.
                            if (queryValue == null || Equals(queryValue, string.Empty))
                            {
                                finalValue = queryValue;
                            }
                            else
                            {
                                // For example, a text such as "abc" fails to parse and is answered
                                // unchanged, while a text that parses as a date is answered as a
                                // DateTime rather than as the string.
                                if (DateTime.TryParse(queryValue.ToString(), out var datetime))
                                {
                                    finalValue = datetime.CheckIfDefault() ? null : datetime;
                                }
                                else
                                {
                                    finalValue = queryValue;
                                }
                            }
                            Responses[key] = () => Task.FromResult(finalValue);
                            break;
                        }
                }
            }
        }

        /// <summary>
        /// Called by EndQuery.
        /// </summary>
        private void ClearQueryResponses()
        {
            Responses.Clear();
        }

        private async Task AddOlItem(string[,] fieldMappings, CancellationToken token)
        {
            // Uses OrgId and OrgTableName as read in the constructor, so user property changes
            // made later are not reflected in the row.
            var item = await _contact.MapItemToArray(fieldMappings, OrgId, OrgTableName, Factory, token);
            // The mapped items are copied into an array before being stored, and one array is
            // added per call.
            OlItems.Add(item.ToArray());
        }

        /// <summary>
        /// Adds one column per mapping row, skipping rows whose type parses as Local and skipping
        /// Body, then four fixed columns. For example, rows (FirstName, Outlook), (Body, Outlook)
        /// and (Notes, Local) give FirstName, LastModificationTime, orgID, EntryID and orgTable.
        /// </summary>
        private void AddColumns(Table table, string[,] fieldMappings)
        {
            var n = fieldMappings.GetLength(0);
            for (var i = 0; i < n; i++)
            {
                var bodyMapped = fieldMappings[i, 0];
                var type = fieldMappings[i, 1];
                // If the type text does not parse, enumType keeps the enum's default value and the
                // switch acts on that value.
                Enum.TryParse(type, out QueryType enumType);
                switch (enumType)
                {
                    //
                    // Local
                    case QueryType.Local:
                    {
                        // Leaves the Body check and the column add for this row.
                        continue;
                    }
                    //
                    // CloudFallback
                    case QueryType.CloudFallback:
                    //
                    // Outlook
                    case QueryType.Outlook:
                    {
                        break;
                    }
                }
                // Body never becomes a column, even when it is mapped.
                if (bodyMapped != "Body")
                {
                    table.Columns.Add(bodyMapped);
                }
            }
            //
            // Add ol columns
            table.Columns.Add("LastModificationTime");
            // These four fixed columns are added on every call, after the mapped ones.
            table.Columns.Add("orgID");
            table.Columns.Add("EntryID");
            table.Columns.Add("orgTable");
        }


        private void Dispose(bool disposing)
        {
            // Makes repeated calls, including the finalizer after an explicit Dispose, do nothing.
            if (_isDisposed)
            {
                return;
            }
            // ReleaseComObject is called only when the field holds a runtime-callable wrapper; any
            // other object is just dropped.
            if (_contact != null && Marshal.IsComObject(_contact))
            {
                Marshal.ReleaseComObject(_contact);
            }
            _contact = null;
            _isDisposed = true;
        }
        #endregion
    }
}
