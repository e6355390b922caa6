/*
 * Declares the Outlook COM types the program calls as local definitions. Through their Guid and
 * TypeIdentifier attributes, the runtime treats them as equivalent to the types in the Outlook
 * type library. Each member is an InternalCall stub, so the Outlook COM object behind the
 * reference supplies the implementation; strings cross as BSTR and object parameters as VARIANT.
 * Folders yield tables, items, subfolders and user-defined properties. The namespace yields
 * default folders, accounts, recipients and items by entry ID. The enums carry Outlook's numeric
 * constants, which cross COM as plain integers, so their values must not change.
 */
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Outlook
{
    /// <summary>
    /// The Guid must equal the Outlook interface ID, otherwise casting an Outlook COM object to
    /// this interface fails with InvalidCastException.
    /// </summary>
    [Guid("00063006-0000-0000-C000-000000000046")]
    [ComImport]
    [TypeIdentifier]
    public interface MAPIFolder
    {
        /// <summary>
        /// These are property definitions held by the folder itself; _UserDefinedProperties
        /// declares their Add and Find.
        /// </summary>
        [DispId(63510)]
        UserDefinedProperties UserDefinedProperties { [MethodImpl(MethodImplOptions.InternalCall)][DispId(63510)][return: MarshalAs(UnmanagedType.Interface)] get; }

        /// <summary>
        /// Both arguments are optional VARIANTs: Filter restricts the rows, and TableContents takes
        /// an OlTableContents value. They have the same untyped object shape that IOlRead uses for
        /// Filter and TableContents.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(64285)]
        Table GetTable([MarshalAs(UnmanagedType.Struct)][Optional][In] object Filter, [MarshalAs(UnmanagedType.Struct)][In][Optional] object TableContents);

        /// <summary>
        /// This identifies the store that holds the folder, and it is the kind of value that
        /// GetItemFromID accepts as EntryIDStore.
        /// </summary>
        [DispId(12552)]
        string StoreID { [MethodImpl(MethodImplOptions.InternalCall)][DispId(12552)][return: MarshalAs(UnmanagedType.BStr)] get; }

        [DispId(12544)]
        Items Items { [return: MarshalAs(UnmanagedType.Interface)][MethodImpl(MethodImplOptions.InternalCall)][DispId(12544)] get; }

        [DispId(8451)]
        Folders Folders { [MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Interface)][DispId(8451)] get; }

        /// <summary>
        /// Name is the only member of this interface with a setter, so a folder can be renamed
        /// through it.
        /// </summary>
        [DispId(12289)]
        string Name { [MethodImpl(MethodImplOptions.InternalCall)][DispId(12289)][return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall)][DispId(12289)][param: In][param: MarshalAs(UnmanagedType.BStr)] set; }
    }

    /// <summary>
    /// These type codes are passed to both property Add methods. The values are not contiguous and
    /// must stay exactly as Outlook numbers them.
    /// </summary>
    [TypeIdentifier("00062fff-0000-0000-c000-000000000046", "Microsoft.Office.Interop.Outlook.OlUserPropertyType")]
    public enum OlUserPropertyType
    {
        olOutlookInternal = 0,
        olText = 1,
        olNumber = 3,
        olDateTime = 5,
        olYesNo = 6,
        olDuration = 7,
        olKeywords = 11,
        olPercent = 12,
        olCurrency = 14,
        olFormula = 18,
        olCombination = 19,
        olInteger = 20,
        olEnumeration = 21,
        olSmartFrom = 22,
    }

    [Guid("00063045-0000-0000-C000-000000000046")]
    [ComImport]
    [TypeIdentifier]
    public interface Recipient
    {
        /// <summary>
        /// Returns whether Outlook matched the recipient name to an address entry.
        /// </summary>
        [DispId(113)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool Resolve();

        [DispId(12291)]
        string Address { [MethodImpl(MethodImplOptions.InternalCall)][DispId(12291)][return: MarshalAs(UnmanagedType.BStr)] get; }

        [DispId(121)]
        AddressEntry AddressEntry { [DispId(121)][return: MarshalAs(UnmanagedType.Interface)][MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)][param: In][param: MarshalAs(UnmanagedType.Interface)][DispId(121)] set; }

        [DispId(12289)]
        string Name { [MethodImpl(MethodImplOptions.InternalCall)][DispId(12289)][return: MarshalAs(UnmanagedType.BStr)] get; }

        /// <summary>
        /// Type is a plain int; for mail recipients it holds an OlMailRecipientType value, such as
        /// olTo = 1.
        /// </summary>
        [DispId(3093)]
        int Type { [MethodImpl(MethodImplOptions.InternalCall)][DispId(3093)] get; [MethodImpl(MethodImplOptions.InternalCall)][param: In][DispId(3093)] set; }
    }

    /// <summary>
    /// Because DefaultMember is Item, the collection is indexable; Add and Find here manage custom
    /// fields on a single item.
    /// </summary>
    [Guid("0006303D-0000-0000-C000-000000000046")]
    [ComImport]
    [DefaultMember("Item")]
    [TypeIdentifier]
    public interface UserProperties : IEnumerable
    {
        /// <summary>
        /// AddToFolderFields and DisplayFormat are optional VARIANTs. Type is an
        /// OlUserPropertyType, for example olText = 1 for a string field.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(102)]
        UserProperty Add([MarshalAs(UnmanagedType.BStr)][In] string Name, [In] OlUserPropertyType Type, [MarshalAs(UnmanagedType.Struct)][In][Optional] object AddToFolderFields, [MarshalAs(UnmanagedType.Struct)][Optional][In] object DisplayFormat);

        /// <summary>
        /// Returns null when no property of that name exists, so callers must test the result
        /// before reading Value.
        /// </summary>
        [DispId(103)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        UserProperty Find([MarshalAs(UnmanagedType.BStr)][In] string Name, [MarshalAs(UnmanagedType.Struct)][In][Optional] object Custom);
    }

    /// <summary>
    /// These definitions live on a folder, not on an item; Add here takes a Formula where the
    /// per-item version takes AddToFolderFields.
    /// </summary>
    [Guid("00063047-0000-0000-C000-000000000046")]
    [ComImport]
    [TypeIdentifier]
    [DefaultMember("Item")]
    public interface _UserDefinedProperties : IEnumerable
    {
        [DispId(102)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        UserDefinedProperty Add([MarshalAs(UnmanagedType.BStr)] [In] string Name, [In] OlUserPropertyType Type, [In] [MarshalAs(UnmanagedType.Struct)] [Optional] object DisplayFormat, [Optional] [MarshalAs(UnmanagedType.Struct)] [In] object Formula);
        
        [DispId(103)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        UserDefinedProperty Find([MarshalAs(UnmanagedType.BStr)][In] string Name);
    }

    /// <summary>
    /// Value is the default member, so late-bound code can read it without naming it; it crosses
    /// COM as a VARIANT.
    /// </summary>
    [Guid("00063042-0000-0000-C000-000000000046")]
    [ComImport]
    [TypeIdentifier]
    [DefaultMember("Value")]
    public interface UserProperty
    {
        [DispId(0)]
        object Value { [return: MarshalAs(UnmanagedType.Struct)][MethodImpl(MethodImplOptions.InternalCall)][DispId(0)] get; [MethodImpl(MethodImplOptions.InternalCall)][param: In][param: MarshalAs(UnmanagedType.Struct)][DispId(0)] set; }
    }

    [Guid("00063040-0000-0000-C000-000000000046")]
    [DefaultMember("Item")]
    [ComImport]
    [TypeIdentifier]
    public interface _Folders : IEnumerable
    {
        /// <summary>
        /// Creates a subfolder named Name. The optional Type takes an OlDefaultFolders value, such
        /// as olFolderContacts = 10, which fixes the kind of item the folder holds.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(95)]
        [return: MarshalAs(UnmanagedType.Interface)]
        MAPIFolder Add([MarshalAs(UnmanagedType.BStr)][In] string Name, [In][Optional][MarshalAs(UnmanagedType.Struct)] object Type);
    }

    [Guid("00063041-0000-0000-C000-000000000046")]
    [ComImport]
    [DefaultMember("Item")]
    [TypeIdentifier]
    public interface _Items : IEnumerable
    {
        /// <summary>
        /// Returns the new item as an untyped IDispatch object, so callers cast it to the item
        /// interface they expect; Type is optional.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(95)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object Add([In][Optional][MarshalAs(UnmanagedType.Struct)] object Type);

        /// <summary>
        /// Returns the first item that matches the filter string, or null when no item matches.
        /// </summary>
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(98)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object Find([MarshalAs(UnmanagedType.BStr)][In] string Filter);
    }

    /// <summary>
    /// These account kinds describe the entries reachable through NameSpace.Accounts.
    /// </summary>
    [TypeIdentifier("00062fff-0000-0000-c000-000000000046", "Microsoft.Office.Interop.Outlook.OlAccountType")]
    public enum OlAccountType
    {
        olExchange = 0,
        olImap = 1,
        olPop3 = 2,
        olHttp = 3,
        olOtherAccount = 5,
    }

    /// <summary>
    /// These values are the arguments for GetDefaultFolder and the Type of _Folders.Add, for
    /// example olFolderCalendar = 9 and olFolderContacts = 10.
    /// </summary>
    [TypeIdentifier("00062fff-0000-0000-c000-000000000046", "Microsoft.Office.Interop.Outlook.OlDefaultFolders")]
    public enum OlDefaultFolders
    {
        olFolderDeletedItems = 3,
        olFolderOutbox = 4,
        olFolderSentMail = 5,
        olFolderInbox = 6,
        olFolderCalendar = 9,
        olFolderContacts = 10,
        olFolderJournal = 11,
        olFolderNotes = 12,
        olFolderTasks = 13,
        olFolderDrafts = 16,
        olPublicFoldersAllPublicFolders = 18,
        olFolderConflicts = 19,
        olFolderSyncIssues = 20,
        olFolderLocalFailures = 21,
        olFolderServerFailures = 22,
        olFolderJunk = 23,
        olFolderRssFeeds = 25,
        olFolderToDo = 28,
        olFolderManagedEmail = 29,
        olFolderSuggestedContacts = 30,
    }

    [Guid("00063002-0000-0000-C000-000000000046")]
    [ComImport]
    [TypeIdentifier]
    public interface _NameSpace
    {
        /// <summary>
        /// Returns the folder of the given kind from the default store; for example,
        /// olFolderCalendar returns the calendar folder.
        /// </summary>
        [DispId(8459)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        MAPIFolder GetDefaultFolder([In] OlDefaultFolders FolderType);

        [DispId(64208)]
        Accounts Accounts { [MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Interface)][DispId(64208)] get; }

        /// <summary>
        /// Builds a Recipient from a name or address; call Resolve before relying on its address
        /// entry.
        /// </summary>
        [DispId(8458)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        Recipient CreateRecipient([MarshalAs(UnmanagedType.BStr)][In] string RecipientName);

        /// <summary>
        /// Loads an item by its entry ID. Passing a folder's StoreID as the optional second
        /// argument names the store, and the item comes back as an untyped IDispatch object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(8457)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetItemFromID([In][MarshalAs(UnmanagedType.BStr)] string EntryIDItem, [MarshalAs(UnmanagedType.Struct)][In][Optional] object EntryIDStore);
    }

    [Guid("000630D2-0000-0000-C000-000000000046")]
    [ComImport]
    [TypeIdentifier]
    public interface _Table
    {
        /// <summary>
        /// Returns up to MaxRows rows as a two-dimensional array indexed by row and then column, in
        /// the order of Columns.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Struct)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(64463)]
        object GetArray([In] int MaxRows);

        [DispId(80)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int GetRowCount();

        [DispId(64403)]
        Columns Columns { [return: MarshalAs(UnmanagedType.Interface)][MethodImpl(MethodImplOptions.InternalCall)][DispId(64403)] get; }
    }

    /// <summary>
    /// These values are passed as the TableContents argument of GetTable: olUserItems selects the
    /// ordinary items and olHiddenItems the folder's hidden ones.
    /// </summary>
    [TypeIdentifier("00062fff-0000-0000-c000-000000000046", "Microsoft.Office.Interop.Outlook.OlTableContents")]
    public enum OlTableContents
    {
        olUserItems = 0,
        olHiddenItems = 1,
    }

    /// <summary>
    /// These are the values that Recipient.Type holds on mail items.
    /// </summary>
    [TypeIdentifier("00062fff-0000-0000-c000-000000000046", "Microsoft.Office.Interop.Outlook.OlMailRecipientType")]
    public enum OlMailRecipientType
    {
        olOriginator = 0,
        olTo = 1,
        olCC = 2,
        olBCC = 3,
    }

    /// <summary>
    /// These item kinds include the OlItemType that IOutlookRepository.Add takes. olContactItem = 2
    /// and olAppointmentItem = 1 are the kinds that fit the contact and appointment folders in
    /// IOlFolderData.
    /// </summary>
    [TypeIdentifier("00062fff-0000-0000-c000-000000000046", "Microsoft.Office.Interop.Outlook.OlItemType")]
    public enum OlItemType
    {
        olMailItem = 0,
        olAppointmentItem = 1,
        olContactItem = 2,
        olTaskItem = 3,
        olJournalItem = 4,
        olNoteItem = 5,
        olPostItem = 6,
        olDistributionListItem = 7,
        olMobileItemSMS = 11,
        olMobileItemMMS = 12,
    }
}
