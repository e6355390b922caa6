#pragma warning disable 1591

namespace Microsoft.Office.Interop.Outlook
{
    using System.Collections;
    using System;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// PIA Name: Outlook
    /// </summary>
    [TypeIdentifier("00062fff-0000-0000-c000-000000000046", "Microsoft.Office.Interop.Outlook.OlSaveAsType")]
    public enum OlSaveAsType
    {
        /// <summary>
        /// Format constants passed as the Type argument of SaveAs. The numbers come from the COM
        /// type library and must not be renumbered.
        /// </summary>
        olTXT = 0,
        
        olRTF = 1,
        
        olTemplate = 2,
        
        /// <summary>
        /// The value the report export passes to produce a .msg document.
        /// </summary>
        olMSG = 3,
        
        olDoc = 4,
        
        olHTML = 5,
        
        olVCard = 6,
        
        olVCal = 7,
        
        olICal = 8,
        
        /// <summary>
        /// The Unicode counterpart of olMSG, which the report export does not use.
        /// </summary>
        olMSGUnicode = 9,
        
        olMHTML = 10,
    }
    
    /// <summary>
    /// exposes the common members of all types in the Outlook object model
    /// </summary>
    [ComImport()]
    [TypeIdentifier()]
    [CompilerGenerated()]
    [Guid("00063006-0000-0000-C000-000000000046")]
    public interface MAPIFolder
    {
        
        /// <summary>
        /// Returns or sets a String corresponding to the display name.
        /// </summary>
        [DispId(12289)]
        string Name
        {
            // Runtime-implemented COM accessor. The DispId must match the type library, and calls
            // are dispatched by the COM runtime.
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(12289)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            // Strings cross the COM boundary as BSTRs in both directions.
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(12289)]
            [param: MarshalAs(UnmanagedType.BStr)]
            [param: In()]
            set;
        }
        
        /// <summary>
        /// Returns a String corresponding to the store ID for the object. Read-only
        /// </summary>
        [DispId(12552)]
        string StoreID
        {
            // Read-only: the interface declares no setter for StoreID.
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(12552)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
    }
    
    /// <summary>
    /// represents a attachment in an Outlook item: a document, or an embedded item, such as a file or another Outlook item
    /// </summary>
    [ComImport()]
    [TypeIdentifier()]
    [CompilerGenerated()]
    [Guid("00063007-0000-0000-C000-000000000046")]
    public interface Attachment
    {
        
        /// <summary>
        /// Returns the AttachmentParent object for the attachment.
        /// </summary>
        [DispId(113)]
        object Parent
        {
            // Returned as IDispatch, so the caller must cast it to the expected parent type.
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(113)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            get;
        }
        
        /// <summary>
        /// Returns the name of the file.
        /// </summary>
        [DispId(14084)]
        string FileName
        {
            // Read-only file name of the attachment.
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(14084)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        
        /// <summary>
        /// Saves the attachment to the specified path.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(104)]
        void SaveAsFile([MarshalAs(UnmanagedType.BStr)] [In()] string Path);
    }
    
    /// <summary>
    /// represents a hypertype link to a Web site on the Internet or a file or document on the computer or a network.
    /// </summary>
    [ComImport()]
    [TypeIdentifier()]
    [CompilerGenerated()]
    [Guid("00063089-0000-0000-C000-000000000046")]
    public interface Link
    {
        
        /// <summary>
        /// Returns or sets the name of the Link object.
        /// </summary>
        [DispId(12289)]
        string Name
        {
            // Read-only in this declaration. The sender name in the report gateway comes from
            // here.
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(12289)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
    }
    
    /// <summary>
    /// represents a recipient of an item
    /// </summary>
    [ComImport()]
    [TypeIdentifier()]
    [CompilerGenerated()]
    [Guid("00063045-0000-0000-C000-000000000046")]
    public interface Recipient
    {
        
        /// <summary>
        /// Returns the email address for the recipient.
        /// </summary>
        [DispId(12291)]
        string Address
        {
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(12291)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        
        /// <summary>
        /// Returns the display name for the recipient.
        /// </summary>
        [DispId(12289)]
        string Name
        {
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(12289)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        
        /// <summary>
        /// Returns OlMailRecipientType indicating the recipient type.
        /// </summary>
        [DispId(3093)]
        int Type
        {
            // The recipient type is exposed as a plain int and is not checked against any enum
            // here.
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(3093)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(3093)]
            [param: In()]
            set;
        }
    }

    /// <summary>
    /// represents a collection of user properties associated with a folder or items, which can be extended to add custom fields.
    /// </summary>
    [ComImport()]
    [TypeIdentifier()]
    [CompilerGenerated()]
    [Guid("0006303D-0000-0000-C000-000000000046")]
    public interface UserProperties : IEnumerable
    {

        /// <summary>
        /// Gets an item from the collection
        /// </summary>
        [DispId(0)]
        UserProperty this[[In()] [MarshalAs(UnmanagedType.Struct)] object Index]
        {
            // The index is marshalled as a VARIANT, so both a position and a property name can be
            // passed.
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(0)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
    }

    /// <summary>
    /// represents a custom Outlook property.
    /// </summary>
    [ComImport()]
    [TypeIdentifier()]
    [CompilerGenerated()]
    [DefaultMember("Value")]
    [Guid("00063042-0000-0000-C000-000000000046")]
    public interface UserProperty
    {
        
        /// <summary>
        /// Returns or sets a value for a property in an item
        /// </summary>
        [DispId(0)]
        object Value
        {
            // The value is marshalled as a VARIANT, so the boxed CLR type depends on the property
            // type.
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(0)]
            [return: MarshalAs(UnmanagedType.Struct)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(0)]
            [param: In()]
            [param: MarshalAs(UnmanagedType.Struct)]
            set;
        }
    }
    
    /// <summary>
    /// The Microsoft Outlook email message.
    /// </summary>
    [ComImport()]
    [TypeIdentifier()]
    [CompilerGenerated()]
    [Guid("00063034-0000-0000-C000-000000000046")]
    public interface _MailItem
    {
        
        /// <summary>
        /// Returns the Application object associated with the item.
        /// </summary>
        [DispId(61440)]
        Application Application
        {
            // Every Application access returns a COM reference that the caller must release.
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(61440)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        
        /// <summary>
        /// Returns the parent of the object. The parent of the object can be an Application, Folder, AddressList, AddressEntry, or AddressList object.
        /// </summary>
        [DispId(61441)]
        object Parent
        {
            // Returned as IDispatch, so the caller must cast it to the parent type.
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(61441)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            get;
        }
        
        /// <summary>
        /// Returns or sets a String representing the body text of the item.
        /// </summary>
        [DispId(37120)]
        string Body
        {
            // Body is the plain-text body. HTMLBody below carries the HTML form.
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(37120)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(37120)]
            [param: MarshalAs(UnmanagedType.BStr)]
            [param: In()]
            set;
        }
        
        /// <summary>
        /// Returns or sets a String representing the subject of the item.
        /// </summary>
        [DispId(55)]
        string Subject
        {
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(55)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(55)]
            [param: MarshalAs(UnmanagedType.BStr)]
            [param: In()]
            set;
        }
        
        /// <summary>
        /// Deletes the mail item.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(61514)]
        void Delete();
        
        /// <summary>
        /// Saves the mail item to the specified path.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(61521)]
        void SaveAs([MarshalAs(UnmanagedType.BStr)] [In()] string Path, [In()] [MarshalAs(UnmanagedType.Struct)] [Optional()] object Type);
        
        /// <summary>
        /// Specifies or returns a String representing in HTML format the body of the specified Microsoft Outlook item.
        /// </summary>
        [DispId(62468)]
        string HTMLBody
        {
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(62468)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(62468)]
            [param: MarshalAs(UnmanagedType.BStr)]
            [param: In()]
            set;
        }
        
        /// <summary>
        /// Returns a Date value that corresponds to the time the item was received.
        /// </summary>
        [DispId(3590)]
        System.DateTime ReceivedTime
        {
            // This getter maps to a DATE value and is marshalled as DateTime.
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(3590)]
            get;
        }
        
        /// <summary>
        /// Returns a Recipients object that represents all of the recipients for an Outlook item: a meeting request and a task request, or a distribution list.
        /// </summary>
        [DispId(63508)]
        Recipients Recipients
        {
            // The Recipients collection is a separate COM object and must be released by the
            // caller.
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(63508)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        
        /// <summary>
        /// Returns or sets a MAPIFolder object.
        /// </summary>
        [DispId(62465)]
        MAPIFolder SaveSentMessageFolder
        {
            // Both directions pass a COM interface reference, so a folder obtained here needs its
            // own release.
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(62465)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(62465)]
            [param: MarshalAs(UnmanagedType.Interface)]
            [param: In()]
            set;
        }
        
        /// <summary>
        /// Returns a String corresponding to the display name of the sender.
        /// </summary>
        [DispId(3098)]
        string SenderName
        {
            // Display name of the sender. SenderEmailAddress below gives the address.
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(3098)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        
        /// <summary>
        /// Returns a Variant containing a Date value that specifies the time, and the date the item was sent.
        /// </summary>
        [DispId(57)]
        System.DateTime SentOn
        {
            // Declared as DateTime, so the value arrives as a DateTime even though the summary
            // says Variant.
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(57)]
            get;
        }

        /// <summary>
        /// Returns a String that represents the email address of the sender of the item.
        /// </summary>
        [DispId(3103)]
        string SenderEmailAddress
        {
            // Read-only in this declaration; there is no setter.
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [DispId(3103)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
    }

}


#pragma warning restore 1591
