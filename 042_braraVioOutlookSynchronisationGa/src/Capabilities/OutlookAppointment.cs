/*
 * Wraps one Outlook AppointmentItem for querying and export. BeginQuery resolves the subject,
 * organizer, dates, body and SMTP addresses up front into plain .NET values and registers them in
 * Responses, so later Query calls only return stored results. EndQuery clears them, and a Query
 * made before BeginQuery or after EndQuery throws KeyNotFoundException. RetrieveOlItems appends a
 * row of mapped fields to OlItems. The wrapper holds its COM reference and releases it once, on
 * Dispose or finalisation.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.API.Constants.Syncing;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Interops;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.Outlook;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using Application = System.Windows.Application;

namespace braraVio.Outlook.Synchronisation.Gateways.Capabilities;

internal sealed class OutlookAppointment : BaseFileable, IOutlookAppointment
{
    private AppointmentItem _appointment;
    private bool _isDisposed;
    private static BitmapImage _image;

    public OutlookAppointment(IInstanceFactory factory) : base(factory) { }

    /// <summary>
    /// Reads the orgID and orgTable user properties. An absent property or an empty value is stored
    /// as null.
    /// </summary>
    public OutlookAppointment(AppointmentItem appointment, IInstanceFactory factory) : this(factory)
    {
        _appointment = appointment;
        IsRecurring = _appointment.IsRecurring;

        string orgId = _appointment.UserProperties["orgID"]?.Value;
        OrgId = string.IsNullOrEmpty(orgId) ? null : orgId;

        var orgTable = _appointment.UserProperties["orgTable"]?.Value;
        OrgTableName = string.IsNullOrEmpty(orgTable) ? null : orgTable;
    }

    ~OutlookAppointment()
    {
        Dispose(false);
    }

    public override string DataType => "braraVio.Appointment";

    public override ImageSource Image
    {
        get
        {
            // The bitmap is static, so it is loaded once and shared by every appointment. If the
            // resource stream is missing, null is returned and loading is tried again on the next
            // call.
            if (_image != null)
                return _image;
            var resourceInfo = Application.GetResourceStream(
                new Uri("/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/appointment_16.png",
                    UriKind.RelativeOrAbsolute));
            if (resourceInfo == null)
                return _image;

            _image = new BitmapImage();
            _image.BeginInit();
            _image.StreamSource = resourceInfo.Stream;
            _image.EndInit();

            return _image;
        }
    }

    public override string Text => _appointment.Subject;

    public override async Task BeginQuery(object importType)
    {
        await ComposeQueryResponses().ConfigureAwait(false);
    }

    public override async Task<object> Query(string key)
    {
        // Keys are matched in lowercase, so "Subject" and "SUBJECT" both reach the "subject"
        // entry.
        var lookup = key.ToLower();
        if (!Responses.TryGetValue(lookup, out var response))
            throw new KeyNotFoundException(lookup);

        return await response();
    }

    /// <summary>
    /// The index is ignored; every index returns the same value as Query(key).
    /// </summary>
    public override async Task<object> Query(string key, int index) => await Query(key);

    public override bool RespondsTo(string key) => Responses.ContainsKey(key.ToLower());

    public override void EndQuery()
    {
        ClearQueryResponses();
    }

    public void Dispose()
    {
        Dispose(true);
    }

    public override async Task RetrieveOlItems(string[,] fieldMappings, CancellationToken token)
    {
        await AddOlItem(fieldMappings, token);
    }

    public override Folder GetCurrentFolder()
    {
        // dynamic lets the Parent chain be walked without knowing each intermediate COM type. The
        // loop stops at the first Folder it reaches.
        dynamic parent = _appointment.Parent;
        while (!(parent is Folder))
            parent = parent.Parent;

        return parent as Folder;
    }

    /// <summary>
    /// Precomputes every value exposed through Query into plain .NET objects.
    /// </summary>
    private async Task ComposeQueryResponses()
    {
        // Drops results from an earlier BeginQuery so the responses reflect the item's current
        // values.
        if (Responses.Any())
            Responses.Clear();

        var subject = string.IsNullOrEmpty(_appointment.Subject)
            ? "?"
            : _appointment.Subject;

        var organizerDisplayName = _appointment.Organizer;
        var requiredAttendees = _appointment.RequiredAttendees;
        // A default Start or End date is replaced by Boundaries.DefaultOrgDateTime before it is
        // stored.
        var start = _appointment.Start.CheckIfDefault() ? Boundaries.DefaultOrgDateTime : _appointment.Start;
        var end = _appointment.End.CheckIfDefault() ? Boundaries.DefaultOrgDateTime : _appointment.End;
        var body = _appointment.Body;

        // The pool receives the Recipients collection through Infuse. It is disposed in the
        // finally block, after every address has been read and before the responses are
        // registered.
        var orgComReleasePool = Factory.Create<IComReleasePool>();

        string[] allToAddress;
        string organizerAddress;
        try
        {
            var recipients = orgComReleasePool.Infuse(_appointment.Recipients);
            // The organizer's recipient is the first one whose Name equals the Organizer display
            // name, ignoring case. A null display name matches nothing, which leads to the
            // fallback branch.
            var organizerRecipient = recipients?.OfType<Recipient>()
                .FirstOrDefault(r => !string.IsNullOrEmpty(r.Name) && organizerDisplayName != null &&
                                     string.Equals(r.Name, organizerDisplayName, StringComparison.OrdinalIgnoreCase));

            if (organizerRecipient != null)
            {
                var rawOrganizerAddress = await GetCachedSmtpAsync(organizerRecipient.Address, _appointment.Application);
                organizerAddress = rawOrganizerAddress?.Trim();
            }
            else
            {
                // Organizer name did not appear in the recipient list — fall back to resolving the
                // organizer display name.
                var resolved = await GetCachedSmtpAsync(organizerDisplayName, _appointment.Application);
                organizerAddress = resolved?.Trim();
            }

            // ToList here materialises every Recipient COM object through the release-pool infuser
            // before we start dereferencing address.
            var toCcRecipients = recipients?.OfType<Recipient>().OnlyToAndCc().ToList()
                                 ?? [];

            var allTo = new List<string>();
            foreach (var recipient in toCcRecipients)
            {
                try
                {
                    var rawRecipientAddress = await GetCachedSmtpAsync(recipient.Address, _appointment.Application);
                    var recipientAddress = rawRecipientAddress?.Trim();
                    // An address is kept only when it is non-blank and differs from the
                    // organizer's address, ignoring case, so the organizer is left out of
                    // to.address. Duplicates among recipients are not removed.
                    if (!string.IsNullOrWhiteSpace(recipientAddress) &&
                        !string.Equals(recipientAddress, organizerAddress, StringComparison.OrdinalIgnoreCase))
                        allTo.Add(recipientAddress);
                }
                catch
                {
                    // Skip unresolvable address rather than fail the whole record.
                }
            }

            // to.address becomes an empty array when no To or Cc recipient yields a usable
            // address.
            allToAddress = allTo.ToArray();
        }
        finally
        {
            orgComReleasePool?.Dispose();
        }

        // Each factory returns an already-completed task over a value captured above, so Query
        // does no further Outlook access.
        Responses["subject"] = () => Task.FromResult<object>(subject);
        Responses["organizer"] = () => Task.FromResult<object>(organizerDisplayName);
        Responses["requiredattendees"] = () => Task.FromResult<object>(requiredAttendees);
        Responses["start"] = () => Task.FromResult<object>(start);
        Responses["end"] = () => Task.FromResult<object>(end);
        Responses["body"] = () => Task.FromResult<object>(body);
        Responses["to.address"] = () => Task.FromResult<object>(allToAddress);
        Responses["from.address"] = () => Task.FromResult<object>(organizerAddress);
    }

    /// <summary>
    /// Creates a separate wrapper that shares this instance's factory but has its own caches,
    /// responses and OlItems.
    /// </summary>
    public IOutlookAppointment CreateItem(AppointmentItem item) => new OutlookAppointment(item, Factory);

    private void ClearQueryResponses()
    {
        Responses.Clear();
    }

    private async Task AddOlItem(string[,] fieldMappings, CancellationToken token)
    {
        // Each call maps the current item into one row and appends it, so calling twice adds two
        // rows.
        var arr = await _appointment.MapItemToArray(fieldMappings, OrgId, OrgTableName, token);
        OlItems.Add(arr.ToArray());
    }

    private void Dispose(bool disposing)
    {
        if (_isDisposed)
            return;

        // The guard above ensures the release happens at most once, whether it is reached through
        // Dispose or through the finalizer.
        if (_appointment != null && Marshal.IsComObject(_appointment)) Marshal.ReleaseComObject(_appointment);

        _appointment = null;
        _isDisposed = true;
    }
}
