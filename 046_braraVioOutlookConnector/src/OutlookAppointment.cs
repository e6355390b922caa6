/*
 * Wraps an Outlook AppointmentItem so it can be filed and queried by field name. The constructor
 * captures the recurrence flag and the orgID and orgTable user properties. BeginQuery fills
 * Responses with lambdas that read the live COM item only when Query invokes them, and EndQuery
 * empties the table, so lookups work only between those two calls. RetrieveOlItems maps the
 * appointment into one row appended to OlItems. Dispose releases the underlying COM object.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Imaging;

using log4net;

using Microsoft.Office.Interop.Outlook;

using braraVio.ePost.Filing;
using braraVio.Outlook.Synchronisation.Shared.Constants.Syncing;
using braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.Outlook;
using braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.System;

namespace braraVio.Outlook.Connector
{
    internal sealed class OutlookAppointment : BaseFileable, braraVio.ePost.Filing.IQueryable, IDisposable
    {
        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        private AppointmentItem _appointment;
        private bool _isDisposed;
        /// <summary>
        /// The icon is static, so it is loaded once and shared by every appointment wrapper.
        /// </summary>
        private static BitmapImage _image;

        public OutlookAppointment(AppointmentItem appointment)
        {
            _appointment = appointment;
            // Recurrence is read once at construction and is not refreshed if the appointment
            // changes later.
            IsRecurring = _appointment.IsRecurring;

            // A missing user property yields null through the null-conditional, and an empty value
            // is also turned into null, so OrgId is either null or non-empty.
            string idProperty = appointment.UserProperties["orgID"]?.Value;
            OrgId = string.IsNullOrEmpty(idProperty) ? null : idProperty;
            // The table name is normalised the same way as the id, so OrgTableName is either null
            // or non-empty.
            dynamic tableProperty = appointment.UserProperties["orgTable"]?.Value;
            OrgTableName = string.IsNullOrEmpty(tableProperty) ? null : tableProperty;
        }

        /// <summary>
        /// The finalizer passes false and only releases the COM object. Because Dispose() does not
        /// suppress finalization, this still runs later, but the _isDisposed guard makes it a
        /// no-op.
        /// </summary>
        ~OutlookAppointment()
        {
            Dispose(false);
        }

        public override string DataType
        {
            get => "braraVio.Appointment";
        }

        public override ImageSource Image
        {
            get
            {
                // The cache is filled only after a successful load. If the resource stream is
                // missing, null is returned and the next call tries again.
                if (_image != null)
                    return _image;

                var stream = System.Windows.Application
                             .GetResourceStream(new Uri(@"/Assets/appointment_16.png",
                                                        UriKind.RelativeOrAbsolute));
                if (stream == null)
                    return _image;

                _image = new BitmapImage();
                _image.BeginInit();
                _image.StreamSource = stream.Stream;
                _image.EndInit();
                return _image;
            }
        }
        public override string Text { get => _appointment.Subject; }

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
            // Keys are stored lower-case, so lookups ignore case. An unknown key, or a call made
            // before BeginQuery, makes the dictionary indexer throw KeyNotFoundException.
            var k = key.ToLower();
            return Responses[k]();
        }

        public override object Query(string key, int index)
        {
            // Every appointment field is single-valued, so the index is ignored.
            return Query(key);
        }

        public override bool RespondsTo(string key)
        {
            return Responses.ContainsKey(key.ToLower());
        }

        public void Dispose()
        {
            Dispose(true);
        }

        public override async Task RetrieveOlItems(string[,] fieldMappings, CancellationToken token)
        {
            await AddOlItem(fieldMappings, token);
        }

        private async Task AddOlItem(string[,] fieldMappings, CancellationToken token)
        {
            // The mapped values are turned into one array and appended as a single row. Each call
            // appends another row without checking for one already present.
            var olItemsToAdd = await _appointment.MapItemToArray(fieldMappings, OrgId, OrgTableName, true, token);

            OlItems.Add(olItemsToAdd.ToArray());
        }

        private void ComposeQueryResponses()
        {
            // Dictionary.Add throws on a duplicate key, so any earlier table is cleared first to
            // let BeginQuery run again safely.
            if (Responses.Any())
                Responses.Clear();

            // An empty or null subject is reported as "?" so that filing always has a non-empty
            // title.
            Responses.Add("subject", () => string.IsNullOrEmpty(_appointment.Subject) ? "?" : _appointment.Subject);
            Responses.Add("organizer", () => _appointment.Organizer);
            Responses.Add("requiredattendees", () => _appointment.RequiredAttendees);
            // Outlook's default date is replaced with Boundaries.DefaultOrgDateTime, and "end"
            // below gets the same treatment.
            Responses.Add("start", () => _appointment.Start.CheckIfDefault() ? Boundaries.DefaultOrgDateTime : _appointment.Start);
            Responses.Add("end", () => _appointment.End.CheckIfDefault() ? Boundaries.DefaultOrgDateTime : _appointment.End);
            Responses.Add("body", () => _appointment.Body);
            Responses.Add("to.address", () =>
                                        {
                                            // The COM objects obtained inside this lambda go
                                            // through the pool, which is disposed as soon as the
                                            // address list has been built.
                                            using (var releasePool = new ComReleasePool())
                                            {
                                                var recipients
                                                    = releasePool.Infuse(_appointment.Recipients);

                                                var org = releasePool.Infuse(_appointment.Organizer);

                                                var smtpAdress = org.GetSmtpAddress(_appointment.Application);
                                                // This keeps To and CC recipients only, converts
                                                // each to SMTP, trims it, drops blanks and removes
                                                // the organizer's own address, ignoring case. For
                                                // example, with organizer a@x and recipients A@X and
                                                // b@y, the result is ["b@y"].
                                                var addresses
                                                    = recipients.OfType<Recipient>()
                                                                .OnlyToAndCc()
                                                                .Select(
                                                                    x => x.Address.ToSmtpAddress(
                                                                                 _appointment.Application)?.Trim())
                                                                .Where(s => !string.IsNullOrWhiteSpace(s)
                                                                            && !string.Equals(
                                                                                s,
                                                                                smtpAdress,
                                                                                StringComparison.OrdinalIgnoreCase))
                                                                .ToArray();
                                                return addresses;
                                            }
                                        });
            Responses.Add("from.address", () =>
                                          {
                                              using (var releasePool = new ComReleasePool())
                                              {
                                                  var org = releasePool.Infuse(_appointment.Organizer);
                                                  // The organizer's SMTP address is used as the sender
                                                  // of the appointment.
                                                  return org.GetSmtpAddress(_appointment.Application);
                                              }
                                          });
        }

        private void ClearQueryResponses()
        {
            Responses.Clear();
        }

        private void Dispose(bool disposing)
        {
            // The guard makes repeated calls, including the later finalizer call, do nothing.
            if (_isDisposed)
                return;

            if (disposing)
            {
                // free managed resources
            }

            // The COM reference is released once and then nulled, so a second dispose path cannot
            // release it again.
            if (_appointment != null) Marshal.ReleaseComObject(_appointment);

            _appointment = null;

            _isDisposed = true;
        }

        public override Folder GetCurrentFolder()
        {
            // The loop climbs the Parent chain through dynamic calls until an object is a Folder,
            // which covers items nested below other items.
            dynamic parent = _appointment.Parent;
            while (!(parent is Folder))
                parent = parent.Parent;

            return parent as Folder;
        }
    }
}
