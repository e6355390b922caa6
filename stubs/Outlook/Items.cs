// Stand-in for Outlook's items (MailItem, ContactItem, AppointmentItem, MeetingItem, ReportItem,
// TaskItem) with their user properties, item properties, property accessor, inspector and conflicts.
// An item keeps its values in memory; Save puts it into its folder, Delete takes it out.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;

namespace Microsoft.Office.Interop.Outlook
{
    /// <summary>The events of an item; Outlook's items raise Send and Close before they act.</summary>
    public interface ItemEvents_10_Event
    {
        event ItemEvents_10_SendEventHandler Send;
        event ItemEvents_10_CloseEventHandler Close;
    }

    public abstract class OutlookItem : ItemEvents_10_Event
    {
        /// <summary>Outlook's "no date": unset date properties read 4501-01-01.</summary>
        internal static readonly DateTime NoDate = new DateTime(4501, 1, 1);
        private readonly Dictionary<string, object> _values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        protected OutlookItem(Folder folder)
        {
            Folder = folder;
            UserProperties = new UserProperties(this);
            PropertyAccessor = new PropertyAccessor();
            Attachments = new Attachments(this);
            CreationTime = DateTime.Now;
        }

        internal Folder Folder { get; set; }

        internal static OutlookItem Create(OlItemType type, Folder folder)
        {
            switch (type)
            {
                case OlItemType.olContactItem: return new ContactItem(folder);
                case OlItemType.olAppointmentItem: return new AppointmentItem(folder);
                case OlItemType.olTaskItem: return new TaskItem(folder);
                default: return new MailItem(folder);
            }
        }

        protected T Get<T>(string name)
        {
            if (_values.TryGetValue(name, out var value)) return (T)value;
            if (typeof(T) == typeof(string)) return (T)(object)"";
            if (typeof(T) == typeof(DateTime)) return (T)(object)NoDate;
            return default;
        }

        protected void Set(string name, object value)
        {
            _values[name] = value;
            Saved = false;
        }

        public Application Application => new ApplicationClass();
        public NameSpace Session => Folder?.Session;
        public dynamic Parent => Folder;
        public string EntryID { get; internal set; }
        public string MessageClass { get => Get<string>(nameof(MessageClass)); set => Set(nameof(MessageClass), value); }
        public string Subject { get => Get<string>(nameof(Subject)); set => Set(nameof(Subject), value); }
        public string Body { get => Get<string>(nameof(Body)); set => Set(nameof(Body), value); }
        public DateTime CreationTime { get; internal set; }
        public DateTime LastModificationTime { get; internal set; } = NoDate;
        public bool Saved { get; internal set; }
        public UserProperties UserProperties { get; }
        public ItemProperties ItemProperties => new ItemProperties(this);
        public PropertyAccessor PropertyAccessor { get; }
        public Attachments Attachments { get; }
        public Conflicts Conflicts { get; } = new Conflicts();
        public Links Links { get; } = new Links();
        public Inspector GetInspector => new Inspector(this);

        private ItemEvents_10_CloseEventHandler _close;
        internal ItemEvents_10_SendEventHandler SendHandlers;
        event ItemEvents_10_CloseEventHandler ItemEvents_10_Event.Close { add => _close += value; remove => _close -= value; }
        event ItemEvents_10_SendEventHandler ItemEvents_10_Event.Send { add => SendHandlers += value; remove => SendHandlers -= value; }

        /// <summary>Stores the item in its folder, with a new entry ID the first time; the modification time is now.</summary>
        public virtual void Save()
        {
            if (EntryID == null) EntryID = Guid.NewGuid().ToString("N").ToUpperInvariant() + Guid.NewGuid().ToString("N").ToUpperInvariant();
            Folder?.Items.Change(items => { if (!items.Contains(this)) items.Add(this); });
            // Outlook keeps modification times to the second.
            var now = DateTime.Now;
            LastModificationTime = new DateTime(now.Year, now.Month, now.Day, now.Hour, now.Minute, now.Second);
            Saved = true;
        }

        /// <summary>
        /// The item is only taken out of its folder; Outlook's Delete moves it to the Deleted Items
        /// folder.
        /// </summary>
        public void Delete()
        {
            Folder?.Items.Change(items => items.Remove(this));
            Folder = null;
        }

        /// <summary>
        /// Opens the item's window: the stand-in shows the item as its file form (header block and
        /// body) on the error output, as its message boxes do.
        /// </summary>
        public void Display(object Modal = null)
        {
            // Modal is ignored, so the call returns at once; in Outlook a modal window blocks
            // until it is closed.
            var shown = System.IO.Path.GetTempFileName();
            StoreFile.WriteItem(this, shown);
            Console.Error.WriteLine("[Outlook] " + System.IO.File.ReadAllText(shown));
            System.IO.File.Delete(shown);
            (Session ?? new ApplicationClass().Session).ActiveInspector = new Inspector(this);
        }

        /// <summary>Closes the item's window: the Close handlers run first and may cancel.</summary>
        public void Close(OlInspectorClose SaveMode)
        {
            var cancel = false;
            _close?.Invoke(ref cancel);
            if (cancel) return;
            var session = Session ?? new ApplicationClass().Session;
            if (ReferenceEquals((object)session.ActiveInspector?.CurrentItem, this)) session.ActiveInspector = null;
            // Only olSave saves; olPromptForSave acts here like olDiscard, while Outlook asks the
            // user whether to save.
            if (SaveMode == OlInspectorClose.olSave) Save();
        }

        /// <summary>Writes the item to a file: a plain header block and the body (the stand-in's .msg, .txt and .vcf form).</summary>
        public void SaveAs(string Path, object Type = null) => StoreFile.WriteItem(this, Path);

        /// <summary>The value of a built-in property, a user property or a DASL property name (…/name) of this item.</summary>
        internal object GetValueByName(string name)
        {
            var plain = name.Contains("/") ? name.Substring(name.LastIndexOf('/') + 1) : name.Trim('[', ']');
            var property = GetType().GetProperty(plain, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
            if (property != null && property.GetIndexParameters().Length == 0 && IsPlain(property.PropertyType)) return property.GetValue(this);
            return UserProperties.Find(plain)?.Value ?? (_values.TryGetValue(plain, out var value) ? value : null);
        }

        internal void SetValueByName(string name, object value)
        {
            var property = GetType().GetProperty(name, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
            if (property != null && property.CanWrite && IsPlain(property.PropertyType))
                property.SetValue(this, value == null || property.PropertyType.IsInstanceOfType(value) ? value : Convert.ChangeType(value, property.PropertyType, CultureInfo.CurrentCulture));
            else if (UserProperties.Find(name) is UserProperty user) user.Value = value;
            else Set(name, value);
        }

        internal IEnumerable<string> PlainPropertyNames =>
            GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance).Where(p => p.GetIndexParameters().Length == 0 && IsPlain(p.PropertyType)).Select(p => p.Name);

        internal static bool IsPlain(Type type) => type == typeof(string) || type == typeof(DateTime) || type == typeof(bool) || type == typeof(int) || type.IsEnum;
    }

    /// <summary>The mail interface that callers cast to where Close and Send would be ambiguous with the events.</summary>
    public interface _MailItem
    {
        Recipients Recipients { get; }
        Attachments Attachments { get; }
        string Subject { get; set; }
        string Body { get; set; }
        void Close(OlInspectorClose SaveMode);
        void Send();
    }

    public class MailItem : OutlookItem, _MailItem
    {
        internal MailItem(Folder folder) : base(folder)
        {
            MessageClass = "IPM.Note";
            Recipients = new Recipients(this);
        }

        public Recipients Recipients { get; }
        public string To { get => Recipients.Line(OlMailRecipientType.olTo); set => Recipients.SetLine(OlMailRecipientType.olTo, value); }
        public string CC { get => Recipients.Line(OlMailRecipientType.olCC); set => Recipients.SetLine(OlMailRecipientType.olCC, value); }
        public string BCC { get => Recipients.Line(OlMailRecipientType.olBCC); set => Recipients.SetLine(OlMailRecipientType.olBCC, value); }
        public string HTMLBody { get => Get<string>(nameof(HTMLBody)); set => Set(nameof(HTMLBody), value); }
        public OlBodyFormat BodyFormat { get => Get<OlBodyFormat>(nameof(BodyFormat)); set => Set(nameof(BodyFormat), value); }
        public string SenderEmailAddress { get => Get<string>(nameof(SenderEmailAddress)); set => Set(nameof(SenderEmailAddress), value); }
        public string SenderName { get => Get<string>(nameof(SenderName)); set => Set(nameof(SenderName), value); }
        public AddressEntry Sender => string.IsNullOrEmpty(SenderEmailAddress) ? null : new AddressEntry(SenderName, SenderEmailAddress);
        public DateTime SentOn { get => Get<DateTime>(nameof(SentOn)); set => Set(nameof(SentOn), value); }
        public DateTime ReceivedTime { get => Get<DateTime>(nameof(ReceivedTime)); set => Set(nameof(ReceivedTime), value); }
        /// <summary>Where the mail goes when it is sent: the sent items.</summary>
        public MAPIFolder SaveSentMessageFolder => (Folder?.Session ?? new ApplicationClass().Session).GetDefaultFolder(OlDefaultFolders.olFolderSentMail);

        /// <summary>Sends the mail: the Send handlers run first and may cancel; the mail then lies in the sent items.</summary>
        public void Send()
        {
            var cancel = false;
            SendHandlers?.Invoke(ref cancel);
            if (cancel) return;
            // Unlike Outlook, which refuses to send a mail with no recipients, this stub sends it
            // without any check.
            var session = Folder?.Session ?? new ApplicationClass().Session;
            var account = session.Accounts.First();
            if (string.IsNullOrEmpty(SenderEmailAddress)) { SenderEmailAddress = account.SmtpAddress; SenderName = account.DisplayName; }
            SentOn = DateTime.Now;
            // The mail moves straight into the sent items and stays usable; in Outlook it passes
            // through the Outbox, and the sent object can no longer be used.
            Folder?.Items.Change(items => items.Remove(this));
            Folder = session.GetDefaultFolder(OlDefaultFolders.olFolderSentMail) as Folder;
            Save();
        }
    }

    public class ContactItem : OutlookItem
    {
        internal ContactItem(Folder folder) : base(folder) { MessageClass = "IPM.Contact"; }

        public string FirstName { get => Get<string>(nameof(FirstName)); set => Set(nameof(FirstName), value); }
        public string LastName { get => Get<string>(nameof(LastName)); set => Set(nameof(LastName), value); }
        /// <summary>
        /// FullName is read-only here and only joins FirstName and LastName; Outlook's can also be
        /// set, and is then parsed into the name parts.
        /// </summary>
        public string FullName => string.Join(" ", new[] { FirstName, LastName }.Where(s => !string.IsNullOrEmpty(s)));
        public string Title { get => Get<string>(nameof(Title)); set => Set(nameof(Title), value); }
        public string CompanyName { get => Get<string>(nameof(CompanyName)); set => Set(nameof(CompanyName), value); }
        public string JobTitle { get => Get<string>(nameof(JobTitle)); set => Set(nameof(JobTitle), value); }
        public string BusinessAddressStreet { get => Get<string>(nameof(BusinessAddressStreet)); set => Set(nameof(BusinessAddressStreet), value); }
        public string BusinessAddressPostalCode { get => Get<string>(nameof(BusinessAddressPostalCode)); set => Set(nameof(BusinessAddressPostalCode), value); }
        public string BusinessAddressCity { get => Get<string>(nameof(BusinessAddressCity)); set => Set(nameof(BusinessAddressCity), value); }
        public string BusinessHomePage { get => Get<string>(nameof(BusinessHomePage)); set => Set(nameof(BusinessHomePage), value); }
        public string BusinessTelephoneNumber { get => Get<string>(nameof(BusinessTelephoneNumber)); set => Set(nameof(BusinessTelephoneNumber), value); }
        public string Business2TelephoneNumber { get => Get<string>(nameof(Business2TelephoneNumber)); set => Set(nameof(Business2TelephoneNumber), value); }
        public string BusinessFaxNumber { get => Get<string>(nameof(BusinessFaxNumber)); set => Set(nameof(BusinessFaxNumber), value); }
        public string MobileTelephoneNumber { get => Get<string>(nameof(MobileTelephoneNumber)); set => Set(nameof(MobileTelephoneNumber), value); }
        public string HomeTelephoneNumber { get => Get<string>(nameof(HomeTelephoneNumber)); set => Set(nameof(HomeTelephoneNumber), value); }
        public string Email1Address { get => Get<string>(nameof(Email1Address)); set => Set(nameof(Email1Address), value); }
        public DateTime Birthday { get => Get<DateTime>(nameof(Birthday)); set => Set(nameof(Birthday), value); }
    }

    public class AppointmentItem : OutlookItem
    {
        internal AppointmentItem(Folder folder) : base(folder)
        {
            MessageClass = "IPM.Appointment";
            Recipients = new Recipients(this);
        }

        public Recipients Recipients { get; }
        public DateTime Start { get => Get<DateTime>(nameof(Start)); set => Set(nameof(Start), value); }
        public DateTime End { get => Get<DateTime>(nameof(End)); set => Set(nameof(End), value); }
        public DateTime StartUTC { get => Start == NoDate ? NoDate : Start.ToUniversalTime(); set => Start = value.ToLocalTime(); }
        public DateTime EndUTC { get => End == NoDate ? NoDate : End.ToUniversalTime(); set => End = value.ToLocalTime(); }
        /// <summary>
        /// The appointment's time zones are taken to be the local one, so these give Start and End
        /// unchanged and the UTC forms convert by the local zone; Outlook converts through the
        /// item's StartTimeZone and EndTimeZone.
        /// </summary>
        public DateTime StartInStartTimeZone { get => Start; set => Start = value; }
        public DateTime EndInEndTimeZone { get => End; set => End = value; }
        public string Location { get => Get<string>(nameof(Location)); set => Set(nameof(Location), value); }
        public string Organizer { get => Get<string>(nameof(Organizer)); set => Set(nameof(Organizer), value); }
        public string RequiredAttendees { get => Recipients.Line(OlMailRecipientType.olTo); set => Recipients.SetLine(OlMailRecipientType.olTo, value); }
        public bool IsRecurring { get => Get<bool>(nameof(IsRecurring)); set => Set(nameof(IsRecurring), value); }
    }

    public class MeetingItem : MailItem
    {
        private readonly AppointmentItem _appointment;
        internal MeetingItem(Folder folder, AppointmentItem appointment, string messageClass) : base(folder) { _appointment = appointment; MessageClass = messageClass; }
        /// <summary>
        /// AddToCalendar is ignored and the appointment given at construction is returned; Outlook,
        /// given true, adds the appointment to the calendar.
        /// </summary>
        public AppointmentItem GetAssociatedAppointment(bool AddToCalendar) => _appointment;
    }

    public class ReportItem : OutlookItem
    {
        internal ReportItem(Folder folder) : base(folder) { MessageClass = "REPORT.IPM.Note.NDR"; }
    }

    public class TaskItem : OutlookItem
    {
        internal TaskItem(Folder folder) : base(folder) { MessageClass = "IPM.Task"; }
    }

    public class UserProperties : IEnumerable
    {
        private readonly OutlookItem _item;
        private readonly List<UserProperty> _properties = new List<UserProperty>();
        internal UserProperties(OutlookItem item) { _item = item; }

        public int Count => _properties.Count;
        public UserProperty this[object Index] => Index is int i ? _properties[i - 1] : Find(Convert.ToString(Index));
        public IEnumerator GetEnumerator() => _properties.ToList().GetEnumerator();

        /// <summary>Adds a user property; a property of that name that the item already has is handed back.</summary>
        public UserProperty Add(string Name, OlUserPropertyType Type, object AddToFolderFields = null, object DisplayFormat = null)
        {
            var property = Find(Name);
            if (property != null) return property;
            _properties.Add(property = new UserProperty(_item, Name, Type));
            // Only an explicit true adds the field to the folder here, while Outlook's
            // AddToFolderFields defaults to true; DisplayFormat is ignored.
            if (AddToFolderFields is true && _item.Folder != null && _item.Folder.UserDefinedProperties.Find(Name) == null)
                _item.Folder.UserDefinedProperties.Add(Name, Type);
            return property;
        }

        public UserProperty Find(string Name, object Custom = null) => _properties.FirstOrDefault(p => string.Equals(p.Name, Name, StringComparison.OrdinalIgnoreCase));
    }

    public class UserProperty
    {
        private readonly OutlookItem _item;
        private object _value;
        internal UserProperty(OutlookItem item, string name, OlUserPropertyType type) { _item = item; Name = name; Type = type; }
        public string Name { get; }
        public OlUserPropertyType Type { get; }
        public dynamic Value { get => _value; set { _value = value; _item.Saved = false; } }
    }

    /// <summary>All properties of an item by name: its built-in properties and its user properties.</summary>
    public class ItemProperties : IEnumerable
    {
        private readonly OutlookItem _item;
        internal ItemProperties(OutlookItem item) { _item = item; }
        private IEnumerable<ItemProperty> All => _item.PlainPropertyNames.Concat(_item.UserProperties.Cast<UserProperty>().Select(p => p.Name)).Select(n => new ItemProperty(_item, n));
        public int Count => All.Count();
        public ItemProperty this[object Index] => Index is int i ? All.ElementAt(i - 1) : All.FirstOrDefault(p => string.Equals(p.Name, Convert.ToString(Index), StringComparison.OrdinalIgnoreCase));
        public IEnumerator GetEnumerator() => All.ToList().GetEnumerator();
    }

    public class ItemProperty
    {
        private readonly OutlookItem _item;
        internal ItemProperty(OutlookItem item, string name) { _item = item; Name = name; }
        public string Name { get; }
        public dynamic Value { get => _item.GetValueByName(Name); set => _item.SetValueByName(Name, (object)value); }
    }

    /// <summary>MAPI properties by schema name, as a client set them.</summary>
    public class PropertyAccessor
    {
        private readonly Dictionary<string, object> _properties = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        /// <summary>
        /// Only names stored through SetProperty are known to this stub; Outlook's accessor also
        /// reads the item's built-in MAPI properties, such as its subject.
        /// </summary>
        public dynamic GetProperty(string SchemaName) => _properties.TryGetValue(SchemaName, out var value) ? value : throw new System.Runtime.InteropServices.COMException("The property " + SchemaName + " is unknown.");
        public void SetProperty(string SchemaName, object Value) => _properties[SchemaName] = Value;
    }

    public class Conflicts : List<object> { }

    public class Links : List<Link> { }

    /// <summary>A link of an item to a contact.</summary>
    public class Link
    {
        internal Link(string name, object item) { Name = name; Item = item; }
        public string Name { get; }
        public dynamic Item { get; }
    }
}
