/*
 * Wraps an Outlook contact item so it can be filed and queried by field key. The constructor
 * caches the orgID and orgTable user properties, storing empty values as null. BeginQuery fills
 * the inherited Responses table with lookups that read the live contact, Query and RespondsTo look
 * keys up in it, and EndQuery empties it again, so queries belong between those two calls.
 * RetrieveOlItems maps the contact through field mappings into one row appended to OlItems.
 * Dispose or the finalizer releases the underlying COM object.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using Microsoft.Office.Interop.Outlook;
using braraVio.ePost.Filing;
using braraVio.Outlook.Synchronisation.Shared.Constants.Syncing;
using braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.Outlook;
using braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.System;
using QueryType = braraVio.Outlook.Synchronisation.Shared.Enums.BraraVio.QueryType;

namespace braraVio.Outlook.Connector
{
    internal sealed class OutlookContact : BaseFileable, braraVio.ePost.Filing.IQueryable, IDisposable
    {
        /// <summary>
        /// COM reference released in Dispose and set to null there, so members that read it fail
        /// after disposal.
        /// </summary>
        private ContactItem _contact;
        private bool _isDisposed;
        /// <summary>
        /// Static, so one icon is shared by all instances and loaded on the first Image read that
        /// finds the resource.
        /// </summary>
        private static BitmapImage _image;

        public OutlookContact(ContactItem contact)
        {
            _contact = contact;
            // Empty values become null so OrgId is either null or a non-empty string; orgTable
            // below follows the same rule.
            string orgIdValue = contact.UserProperties["orgID"]?.Value;
            OrgId = string.IsNullOrEmpty(orgIdValue) ? null : orgIdValue;
            var orgTableValue = contact.UserProperties["orgTable"]?.Value;
            OrgTableName = string.IsNullOrEmpty(orgTableValue) ? null : orgTableValue;
        }

        /// <summary>
        /// Passes false, yet Dispose(false) still releases the COM object, so a contact that is
        /// never disposed is released at finalization.
        /// </summary>
        ~OutlookContact()
        {
            Dispose(false);
        }

        #region Properties

        public override string DataType
        {
            get { return "braraVio.Contact"; }
        }

        public override ImageSource Image
        {
            get
            {
                const string uriImage = "/Assets/contact_16.png";
                if (_image != null) return _image;
                System.Windows.Resources.StreamResourceInfo sr = System.Windows.Application.GetResourceStream(
                new Uri(uriImage, UriKind.RelativeOrAbsolute));
                // When the resource is missing, null is returned and the load is tried again on
                // the next read.
                if (sr == null) return _image;
                _image = new BitmapImage();
                _image.BeginInit();
                _image.StreamSource = sr.Stream;
                _image.EndInit();
                return _image;
            }
        }

        public override string Text
        {
            get { return _contact.FullName; }
        }

        #endregion

        public override void BeginQuery()
        {
            ComposeQueryResponses();
        }

        public override void EndQuery()
        {
            ClearQueryResponses();
        }

        public override object Query(string key)
        {
            // Keys are lowercased here and in RespondsTo, and ComposeQueryResponses registers only
            // lowercase keys, so lookups ignore case. The getter runs now, so the value reflects
            // the contact at call time.
            key = key.ToLower();
            return Responses[key]();
        }

        /// <summary>
        /// The index is ignored, since every contact field holds a single value.
        /// </summary>
        public override object Query(string key, int index)
        {
            return Query(key);
        }

        public override bool RespondsTo(string key)
        {
            return Responses.ContainsKey(key.ToLower());
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
      
        public override async Task RetrieveOlItems(string[,] fieldMappings, CancellationToken token)
        {
            await AddOlItem(fieldMappings, token);
        }

        public override Folder GetCurrentFolder()
        {
            dynamic item = _contact.Parent;

            // Climbs the Parent chain through dynamic dispatch until it reaches a Folder, with no
            // depth limit.
            while (!(item is Folder))
            {
                item = item.Parent;
            }

            return item as Folder;
        }

        private void ComposeQueryResponses()
        {
            // Clearing first means a second BeginQuery without an EndQuery does not add the same
            // keys twice.
            if (Responses.Any())
                Responses.Clear();
            // Falls back to the full name when the company is empty, so a private contact still
            // yields a company name.
            Responses.Add("companyname", () => string.IsNullOrEmpty(_contact.CompanyName) ? _contact.FullName : _contact.CompanyName);
            Responses.Add("businessaddressstreet", () => _contact.BusinessAddressStreet);
            Responses.Add("businessaddresspostalcode", () => _contact.BusinessAddressPostalCode);
            Responses.Add("businessaddresscity", () => _contact.BusinessAddressCity);
            Responses.Add("businesshomepage", () => _contact.BusinessHomePage);
            Responses.Add("businesstelephonenumber", () => _contact.BusinessTelephoneNumber);
            Responses.Add("business2telephonenumber", () => _contact.Business2TelephoneNumber);
            Responses.Add("businessfaxnumber", () => _contact.BusinessFaxNumber);
            Responses.Add("body", () => _contact.Body);
            // An empty title is returned as the literal "???" rather than empty.
            Responses.Add("title", () => string.IsNullOrEmpty(_contact.Title) ? "???" : _contact.Title);
            Responses.Add("firstname", () => _contact.FirstName);
            Responses.Add("lastname", () => _contact.LastName);
            // A default birthday is swapped for Boundaries.DefaultOrgDateTime instead of being
            // passed on.
            Responses.Add("birthday", () => _contact.Birthday.CheckIfDefault() ? Boundaries.DefaultOrgDateTime : _contact.Birthday);
            Responses.Add("jobtitle", () => _contact.JobTitle);
            Responses.Add("mobiletelephonenumber", () => _contact.MobileTelephoneNumber);
            // Resolves the stored address to its SMTP form through the contact's Application.
            Responses.Add("email1address", () => _contact.Email1Address.ToSmtpAddress(_contact.Application));
            Responses.Add("hometelephonenumber", () => _contact.HomeTelephoneNumber);
        }

        private void ClearQueryResponses()
        {
            Responses.Clear();
        }

        /// <summary>
        /// Creates a new list which contains the values of the contact item and adds it to the item collection.
        /// </summary>
        /// <param name="fieldMappings">The field mappings used to map the contact item.</param>
        /// <param name="token">Cancellation token for the mapping process</param>
        private async Task AddOlItem(string[,] fieldMappings, CancellationToken token)
        {
            var olItemsToAdd = await _contact.MapItemToArray(fieldMappings, OrgId, OrgTableName, true, token);
            // One contact adds exactly one row, converted to an array.
            OlItems.Add(olItemsToAdd.ToArray());
        }

        /// <summary>
        /// Adds one column per mapping row, taking the name from column 0 and the type from column
        /// 1. Rows whose type is Query and rows named Body are skipped, then four fixed bookkeeping
        /// columns are appended.
        /// </summary>
        private void AddColumns(Table table, string[,] fieldMappings)
        {
            int rows = fieldMappings.GetLength(0);

            for (int i = 0; i < rows; i++)
            {
                var columnName = fieldMappings[i, 0];
                var columnType = fieldMappings[i, 1];

                // If the type text does not parse, type keeps the enum's default value and goes
                // through the same switch.
                Enum.TryParse(columnType, out QueryType type);
                switch (type)
                {
                    case QueryType.Query: break;
                    default:
                        switch (columnName)
                        {
                            case "Body": break;
                            default: table.Columns.Add(columnName); break;
                        }

                        break;
                }
            }

            table.Columns.Add("LastModificationTime");
            table.Columns.Add("orgID");
            table.Columns.Add("EntryID");
            table.Columns.Add("orgTable");
        }

        #region IDisposable

        private void Dispose(bool disposing)
        {
            // The guard makes repeated Dispose calls, or a finalizer run after Dispose, do
            // nothing.
            if (_isDisposed) return;

            if (disposing)
            {
            }

            if (_contact != null)
            {
                Marshal.ReleaseComObject(_contact);
            }

            _contact = null;
            _isDisposed = true;
        }

        #endregion
    }
}
