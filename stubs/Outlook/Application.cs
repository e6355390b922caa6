// Stand-in for Outlook's Application object (Microsoft.Office.Interop.Outlook.Application and its
// coclass), its MAPI namespace, accounts, stores, explorer and inspector. Outlook runs once per
// machine: every Application made here works on the same session, whose folders and items are held
// in memory (StoreFile fills a folder from a small file).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Outlook
{
    [ComImport, Guid("6C1E8D3B-2F0A-4B8E-9C51-0B7D2E4A9F10"), CoClass(typeof(ApplicationClass))]
    public interface Application
    {
        NameSpace Session { get; }
        string Version { get; }
        NameSpace GetNamespace(string Type);
        dynamic CreateItem(OlItemType ItemType);
        Explorer ActiveExplorer();
        /// <summary>The window of the item that was displayed last (null when none is open).</summary>
        Inspector ActiveInspector();
        void Quit();
    }

    /// <summary>Outlook's application events: Quit is raised when Outlook closes (the host calls Quit).</summary>
    public interface ApplicationEvents_11_Event
    {
        event ApplicationEvents_11_QuitEventHandler Quit;
    }

    public delegate void ApplicationEvents_11_QuitEventHandler();

    public class ApplicationClass : Application, ApplicationEvents_11_Event
    {
        private static ApplicationEvents_11_QuitEventHandler _quit;
        event ApplicationEvents_11_QuitEventHandler ApplicationEvents_11_Event.Quit { add => _quit += value; remove => _quit -= value; }
        public Inspector ActiveInspector() => SharedSession.ActiveInspector;
        public void Quit() => _quit?.Invoke();

        private static readonly NameSpace SharedSession = new NameSpace();

        public NameSpace Session => SharedSession;
        public string Version => "16.0.0.0";
        public NameSpace GetNamespace(string Type) => SharedSession;
        public dynamic CreateItem(OlItemType ItemType) => OutlookItem.Create(ItemType, SharedSession.GetDefaultFolder(OlItemTypes.DefaultFolderOf(ItemType)) as Folder);
        public Explorer ActiveExplorer() => SharedSession.Explorer;
    }

    /// <summary>The MAPI session: one store with the default folders, one account, the items by entry ID.</summary>
    public class NameSpace
    {
        internal readonly Store DefaultStore;
        internal readonly Explorer Explorer;

        internal NameSpace()
        {
            DefaultStore = new Store(this, "Outlook");
            Accounts = new Accounts { new Account("user@braravio.example", DefaultStore) };
            Explorer = new Explorer(this);
        }

        public Accounts Accounts { get; }
        internal Inspector ActiveInspector { get; set; }
        public Folders Folders => new Folders(null, new List<Folder> { DefaultStore.Root });
        public Recipient CurrentUser => new Recipient(this, Accounts.First().SmtpAddress);
        public Application Application => new ApplicationClass();

        public void Logon(object Profile = null, object Password = null, object ShowDialog = null, object NewSession = null) { }

        public MAPIFolder GetDefaultFolder(OlDefaultFolders FolderType) => DefaultStore.GetDefaultFolder(FolderType);

        public Recipient CreateRecipient(string RecipientName) => new Recipient(this, RecipientName);

        /// <summary>Finds a saved item of any folder by its entry ID; an unknown ID fails as in Outlook.</summary>
        public dynamic GetItemFromID(string EntryIDItem, object EntryIDStore = null)
            => DefaultStore.AllFolders().SelectMany(f => f.Items.All).FirstOrDefault(i => i.EntryID == EntryIDItem)
               ?? throw new COMException("The item with the entry ID " + EntryIDItem + " was not found.", unchecked((int)0x8004010F));

        /// <summary>Opens a shared item from a file that StoreFile wrote or reads (a .vcf becomes a contact).</summary>
        public dynamic OpenSharedItem(string Path) => StoreFile.ReadItem(this, Path);

        internal IEnumerable<ContactItem> Contacts => DefaultStore.AllFolders().SelectMany(f => f.Items.All).OfType<ContactItem>();
    }

    public class Account
    {
        internal Account(string smtpAddress, Store store) { SmtpAddress = smtpAddress; DisplayName = smtpAddress; DeliveryStore = store; }
        public string DisplayName { get; }
        public string SmtpAddress { get; }
        public OlAccountType AccountType => OlAccountType.olPop3;
        public Store DeliveryStore { get; }
    }

    public class Accounts : List<Account>
    {
        public new Account this[int index] => base[index - 1];
    }

    public class Store
    {
        private readonly Dictionary<OlDefaultFolders, Folder> _defaults = new Dictionary<OlDefaultFolders, Folder>();

        internal Store(NameSpace session, string displayName)
        {
            Session = session;
            DisplayName = displayName;
            StoreID = Guid.NewGuid().ToString("N").ToUpperInvariant();
            Root = new Folder(this, null, displayName, OlItemType.olMailItem);
            Add(OlDefaultFolders.olFolderInbox, "Posteingang", OlItemType.olMailItem);
            Add(OlDefaultFolders.olFolderSentMail, "Gesendete Elemente", OlItemType.olMailItem);
            Add(OlDefaultFolders.olFolderDrafts, "Entwürfe", OlItemType.olMailItem);
            Add(OlDefaultFolders.olFolderOutbox, "Postausgang", OlItemType.olMailItem);
            Add(OlDefaultFolders.olFolderDeletedItems, "Gelöschte Elemente", OlItemType.olMailItem);
            Add(OlDefaultFolders.olFolderCalendar, "Kalender", OlItemType.olAppointmentItem);
            Add(OlDefaultFolders.olFolderContacts, "Kontakte", OlItemType.olContactItem);
            Add(OlDefaultFolders.olFolderTasks, "Aufgaben", OlItemType.olTaskItem);
        }

        private void Add(OlDefaultFolders kind, string name, OlItemType type) => _defaults[kind] = Root.Folders.Add(name, type) as Folder;

        internal NameSpace Session { get; }
        internal Folder Root { get; }
        public string DisplayName { get; }
        public string StoreID { get; }
        public MAPIFolder GetDefaultFolder(OlDefaultFolders FolderType)
            => _defaults.TryGetValue(FolderType, out var folder) ? folder : throw new COMException("The default folder " + FolderType + " does not exist.");

        internal IEnumerable<Folder> AllFolders()
        {
            var stack = new Stack<Folder>();
            stack.Push(Root);
            while (stack.Count > 0)
            {
                var folder = stack.Pop();
                yield return folder;
                foreach (Folder child in folder.Folders) stack.Push(child);
            }
        }
    }

    /// <summary>The active explorer: the items a user (here: the host or a test) selected.</summary>
    public class Explorer
    {
        private readonly NameSpace _session;
        internal Explorer(NameSpace session) { _session = session; }
        public Selection Selection { get; } = new Selection();
        public AttachmentSelection AttachmentSelection { get; } = new AttachmentSelection();
        public string Caption => "Outlook";
        public void ClearSelection() => Selection.Clear();
        /// <summary>The reading pane is shown, the other panes as Outlook starts.</summary>
        public bool IsPaneVisible(OlPane Pane) => true;
        public event ExplorerEvents_10_SelectionChangeEventHandler SelectionChange;
        public event ExplorerEvents_10_AttachmentSelectionChangeEventHandler AttachmentSelectionChange;

        /// <summary>Selects items as a user does and raises SelectionChange; the attachments selected before are no longer.</summary>
        public void Select(params object[] items)
        {
            AttachmentSelection.Clear();
            Selection.Clear();
            Selection.AddRange(items);
            SelectionChange?.Invoke();
        }

        /// <summary>Selects attachments of the mail in the reading pane as a user clicks them, and raises AttachmentSelectionChange.</summary>
        public void SelectAttachments(params Attachment[] attachments)
        {
            AttachmentSelection.Clear();
            AttachmentSelection.AddRange(attachments);
            AttachmentSelectionChange?.Invoke();
        }
    }

    public class Selection : List<object>
    {
        public new dynamic this[int index] => base[index - 1];
    }

    public class AttachmentSelection : List<Attachment>
    {
        public new Attachment this[int index] => base[index - 1];
    }

    public class Inspector
    {
        private readonly OutlookItem _item;
        internal Inspector(OutlookItem item) { _item = item; }
        public dynamic CurrentItem => _item;
        /// <summary>The Word editor of the item's window; no Word runs beside the stand-in.</summary>
        public dynamic WordEditor => null;
        public void Close(OlInspectorClose SaveMode) => _item.Close(SaveMode);
    }

    public delegate void ExplorerEvents_10_SelectionChangeEventHandler();
    public delegate void ExplorerEvents_10_AttachmentSelectionChangeEventHandler();
    public delegate void ItemEvents_10_SendEventHandler(ref bool Cancel);
    public delegate void ItemEvents_10_CloseEventHandler(ref bool Cancel);
}
