namespace braraVio.Outlook.Synchronisation.Gateways.Files
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Windows;
    using System.Windows.Media;
    using System.Windows.Media.Imaging;
    using System.Windows.Resources;
    using API.Interfaces.Gateways.Capabilities;
    using API.Interfaces.Gateways.Files;
    using API.Interfaces.Services.Factories;
    using Capabilities;
    using Microsoft.Office.Interop.Outlook;
    using Common.Helpers.Extensions.System;
    using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Interops;
    using Application = Microsoft.Office.Interop.Outlook.Application;
    using Exception = System.Exception;
    using Outlook = API.Constants.Outlook;


    /// <summary>
    /// OutlookMeeting
    /// </summary>
    /// <seealso cref="braraVio.Outlook.Synchronisation.Gateways.Capabilities.BaseFileable" />
    /// <seealso cref="braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Files.IOutlookMeeting" />
    /// <seealso cref="braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities.IFileable" />
    /// <seealso cref="braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Queries.IQueryable" />
    internal sealed partial class OutlookMeeting : BaseFileable, IOutlookMeeting
    {
        /// <summary>
        /// The appointment
        /// </summary>
        private readonly AppointmentItem _appointment;

        /// <summary>
        /// The meeting item
        /// </summary>
        private readonly MeetingItem _meetingItem;

        /// <summary>
        /// The is disposed
        /// </summary>
        private bool _isDisposed;

        /// <summary>
        /// The is not associated
        /// </summary>
        private readonly bool _isNotAssociated;

        /// <summary>
        /// The image
        /// </summary>
        private static BitmapImage _image;

        /// <summary>
        /// Initializes a new instance of the <see cref="OutlookMeeting"/> class.
        /// </summary>
        /// <param name="factory">The factory.</param>
        public OutlookMeeting(IInstanceFactory factory) : base(factory)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="OutlookMeeting"/> class.
        /// </summary>
        /// <param name="meetingItem">The meeting item.</param>
        /// <param name="factory">The factory.</param>
        public OutlookMeeting(MeetingItem meetingItem, IInstanceFactory factory) : this(factory)
        {
            // Anything that is not a meeting message class leaves the item and the appointment
            // unset, so every member that reads the meeting item would then fail with a null
            // reference.
            if (!Outlook.MeetingItemMessageClass.AllMeetings.Contains(meetingItem.MessageClass)) return;

            _meetingItem = meetingItem;
            // Passing false means no appointment is added to the calendar; null means the meeting
            // has none yet, and the start and end times are then read from the meeting item's own
            // properties.
            _appointment = meetingItem.GetAssociatedAppointment(false);
            if (_appointment == null)
            {
                _isNotAssociated = true;
            }
        }

        /// <summary>
        /// Finalizes an instance of the <see cref="OutlookMeeting"/> class.
        /// </summary>
        ~OutlookMeeting()
        {
            // Only a flag is set on disposal; the meeting item and appointment are not released
            // here.
            Dispose(false);
        }

        /// <summary>
        /// Gets the type of the data.
        /// </summary>
        /// <value>
        /// The type of the data.
        /// </value>
        public override string DataType => "braraVio.AppointmentConfirmation";

        /// <summary>
        /// Gets the image.
        /// </summary>
        /// <value>
        /// The image.
        /// </value>
        public override ImageSource Image
        {
            get
            {
                // The bitmap is static, so it is loaded once and shared by every meeting; if the
                // resource is missing, null is returned and the lookup is tried again on the next
                // read.
                if (_image != null)
                    return _image;

                if (!(System.Windows.Application.GetResourceStream(new Uri(@"/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/appointment_16.png", UriKind.RelativeOrAbsolute)) is StreamResourceInfo streamResourceInfo))
                    return _image;
                _image = new BitmapImage();
                _image.BeginInit();
                _image.StreamSource = streamResourceInfo.Stream;
                _image.EndInit();
                return _image;
            }
        }

        /// <summary>
        /// Gets the text.
        /// </summary>
        /// <value>
        /// The text.
        /// </value>
        public override string Text
        {
            get { return GetSubject(); }
        }

        /// <summary>
        /// Begins the query.
        /// </summary>
        /// <param name="importType">The import type.</param>
        public override async System.Threading.Tasks.Task BeginQuery(object importType)
        {
            // The import type is not used; every response is built up front from a snapshot of the
            // meeting.
            await ComposeQueryResponses().ConfigureAwait(false);
        }

        /// <summary>
        /// Queries the specified key.
        /// </summary>
        /// <param name="key">The key.</param>
        /// <returns></returns>
        public override async System.Threading.Tasks.Task<object> Query(string key)
        {
            // Response keys are stored in lower case, so lookups ignore case; "Subject" and
            // "SUBJECT" both find "subject".
            string keyLower = key.ToLower();
            if (Responses.TryGetValue(keyLower, out Func<System.Threading.Tasks.Task<object>> responseTask))
                return await responseTask();
            throw new KeyNotFoundException(keyLower);
        }

        /// <summary>
        /// Queries the specified key.
        /// </summary>
        /// <param name="key">The key.</param>
        /// <param name="index">The index.</param>
        /// <returns></returns>
        public override async System.Threading.Tasks.Task<object> Query(string key, int index)
        {
            // A meeting has no indexed values, so the index is ignored and the single value for
            // the key is returned.
            return await Query(key);
        }

        /// <summary>
        /// Responds to.
        /// </summary>
        /// <param name="key">The key.</param>
        /// <returns></returns>
        public override bool RespondsTo(string key)
        {
            return Responses.ContainsKey(key.ToLower());
        }

        /// <summary>
        /// Ends the query.
        /// </summary>
        public override void EndQuery()
        {
            ClearQueryResponses();
        }

        /// <summary>
        /// Creates the item.
        /// </summary>
        /// <param name="meetingItem">The meeting item.</param>
        /// <returns></returns>
        public IOutlookMeeting CreateItem(MeetingItem meetingItem)
        {
            return new OutlookMeeting(meetingItem, Factory);
        }

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
        }

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources.
        /// </summary>
        /// <param name="disposing">
        /// <c>true</c> to release both managed and unmanaged resources ; <c>false</c> to release only
        /// unmanaged resources.
        /// </param>
        private void Dispose(bool disposing)
        {
            if (_isDisposed) return;

            _isDisposed = true;
        }

        /// <summary>
        /// Composes the query responses.
        /// </summary>
        private async System.Threading.Tasks.Task ComposeQueryResponses()
        {
            // Responses left over from an earlier query are dropped so that each query starts from
            // the current state of the meeting.
            if (Responses.Any())
                Responses.Clear();

            // Get values
            string organizerDisplayName = _meetingItem.SenderName;
            SetStartEnd(out DateTime start, out DateTime end);
            string body = _meetingItem.Body;

            // Requiredattendees
            List<string> requiredAttendeesList = new List<string>();

            List<string> toList = new List<string>();

            string fromAddress;
            using (IComReleasePool pool = Factory.Create<IComReleasePool>())
            {
                // Type, name and address are copied into tuples while the pool still holds the
                // recipients collection, so the awaited address lookups below never touch a COM
                // object after the pool has released it.
                List<(int type, string name, string address)> recipientSnapshots = new List<(int, string, string)>();

                string fromRaw = _meetingItem.SenderEmailAddress;

                Recipients recipients = pool.Infuse(_meetingItem.Recipients);
                recipientSnapshots.AddRange(recipients.Cast<Recipient>()
                    .Select(r => (r.Type, r.Name, r.Address)));

                // The sender address may not be in SMTP form, so it is resolved first; a null or
                // blank result leaves the from address null or blank.
                string fromResolved = await GetCachedSmtpAsync(fromRaw, _meetingItem.Application);
                fromAddress = fromResolved?.Trim();

                foreach (var r in recipientSnapshots)
                {
                    // Only required attendees go into the attendee names; every recipient,
                    // optional or resource included, is still added to the to addresses.
                    if (r.type == (int)OlMeetingRecipientType.olRequired)
                        requiredAttendeesList.Add(r.name);

                    string smtpOut = await GetCachedSmtpAsync(r.address, _meetingItem.Application);
                    string smtpTrimmed = smtpOut?.Trim();
                    // Recipients whose address cannot be resolved to SMTP are left out, so the to
                    // addresses can be fewer than the recipients.
                    if (!string.IsNullOrWhiteSpace(smtpTrimmed))
                        toList.Add(smtpTrimmed);
                }
            }

            // Example: required attendees "Ann" and "Bob" give "Ann; Bob", and none gives an empty
            // string.
            string requiredAttendees = string.Join("; ", requiredAttendeesList);
            string[] allToAddress = toList.ToArray();

            // Each response returns a value captured at compose time, so later changes to the
            // meeting are not seen until the next query begins.
            Responses["subject"] =
                async () => await System.Threading.Tasks.Task.FromResult((object)Text);
            Responses["organizer"] =
                async () => await System.Threading.Tasks.Task.FromResult((object)organizerDisplayName);
            Responses["requiredattendees"] =
                async () => await System.Threading.Tasks.Task.FromResult((object)requiredAttendees);
            Responses["start"] = async () =>
                await System.Threading.Tasks.Task.FromResult((object)start);
            Responses["end"] =
                async () => await System.Threading.Tasks.Task.FromResult((object)end);
            Responses["body"] =
                async () => await System.Threading.Tasks.Task.FromResult((object)body);
            Responses["to.address"] =
                async () => await System.Threading.Tasks.Task.FromResult((object)allToAddress);
            Responses["from.address"] =
                async () => await System.Threading.Tasks.Task.FromResult((object)fromAddress);
        }

        /// <summary>
        /// Gets the subject.
        /// </summary>
        /// <returns></returns>
        private string GetSubject()
        {
            // An empty meeting subject falls back to the appointment's subject and then to "?", so
            // the text is never null or empty.
            if (!string.IsNullOrEmpty(_meetingItem.Subject))
                return _meetingItem.Subject;

            if (!_isNotAssociated)
                if (_appointment.Subject != null)
                    return _appointment.Subject;
            return "?";
        }

        /// <summary>
        /// Sets the start/end.
        /// </summary>
        /// <param name="start">The start.</param>
        /// <param name="end">The end.</param>
        private void SetStartEnd(out DateTime start, out DateTime end)
        {
            // Set dates.
            DateTime appointmentItemStart;
            DateTime appointmentItemEnd;

            if (_isNotAssociated)
            {
                appointmentItemStart = GetStartFromMeetingItem(_meetingItem);
                appointmentItemEnd = GetEndFromMeetingItem(_meetingItem);
            }
            else
            {
                appointmentItemStart = _appointment.Start;
                appointmentItemEnd = _appointment.End;
            }

            // A default date, for example one the item never set, is replaced by the shared
            // boundary date so the CRM never receives an unset value.
            start = appointmentItemStart.CheckIfDefault()
                ? API.Constants.Syncing.Boundaries.DefaultOrgDateTime
                : appointmentItemStart;
            end = appointmentItemEnd.CheckIfDefault()
                ? API.Constants.Syncing.Boundaries.DefaultOrgDateTime
                : appointmentItemEnd;
        }

        /// <summary>
        /// Gets the start from meeting item.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <returns></returns>
        private DateTime GetStartFromMeetingItem(MeetingItem item)
        {
            DateTime start;
            using (IComReleasePool pool = Factory.Create<IComReleasePool>())
            {
                PropertyAccessor propertyAccessor = pool.Infuse(item.PropertyAccessor);
                // The named property is read as UTC and then shown in local time, matching the
                // local times the appointment's own start gives.
                start = DateTime.SpecifyKind((DateTime)propertyAccessor.GetProperty(
                    @"http://schemas.microsoft.com/mapi/id/{00062002-0000-0000-C000-000000000046}/820D000040"),
                    DateTimeKind.Utc);
                // Example: 09:00 UTC is returned as 10:00 when the local zone is UTC+1.
                start = start.ToLocalTime();
            }

            return start;
        }

        /// <summary>
        /// Gets the end from meeting item.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <returns></returns>
        private DateTime GetEndFromMeetingItem(MeetingItem item)
        {
            DateTime end;
            using (IComReleasePool pool = Factory.Create<IComReleasePool>())
            {
                PropertyAccessor propertyAccessor = pool.Infuse(item.PropertyAccessor);
                // Same conversion as for the start: the raw UTC value is marked as UTC before it
                // is turned into local time.
                end = DateTime.SpecifyKind((DateTime)propertyAccessor.GetProperty(
                    @"http://schemas.microsoft.com/mapi/id/{00062002-0000-0000-C000-000000000046}/820E000040"),
                    DateTimeKind.Utc);
                end = end.ToLocalTime();
            }

            return end;
        }

        /// <summary>
        /// Clears the query responses.
        /// </summary>
        private void ClearQueryResponses()
        {
            Responses.Clear();
        }
    }
}
