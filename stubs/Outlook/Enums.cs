// Stand-in for Outlook's enumerations (values as the repo's embedded interop copies give them) and
// for the mapping between item types, default folders and message classes.
namespace Microsoft.Office.Interop.Outlook
{
    public enum OlItemType { olMailItem = 0, olAppointmentItem = 1, olContactItem = 2, olTaskItem = 3, olJournalItem = 4, olNoteItem = 5, olPostItem = 6, olDistributionListItem = 7, olMobileItemSMS = 11, olMobileItemMMS = 12 }
    public enum OlDefaultFolders { olFolderDeletedItems = 3, olFolderOutbox = 4, olFolderSentMail = 5, olFolderInbox = 6, olFolderCalendar = 9, olFolderContacts = 10, olFolderJournal = 11, olFolderNotes = 12, olFolderTasks = 13, olFolderDrafts = 16 }
    public enum OlTableContents { olUserItems = 0, olHiddenItems = 1 }
    public enum OlUserPropertyType { olOutlookInternal = 0, olText = 1, olNumber = 3, olDateTime = 5, olYesNo = 6, olDuration = 7, olKeywords = 11, olPercent = 12, olCurrency = 14, olFormula = 18, olCombination = 19, olInteger = 20, olEnumeration = 21, olSmartFrom = 22 }
    public enum OlSaveAsType { olTXT = 0, olRTF = 1, olTemplate = 2, olMSG = 3, olDoc = 4, olHTML = 5, olVCard = 6, olVCal = 7, olICal = 8, olMSGUnicode = 9, olMHTML = 10 }
    public enum OlBodyFormat { olFormatUnspecified = 0, olFormatPlain = 1, olFormatHTML = 2, olFormatRichText = 3 }
    public enum OlAttachmentType { olByValue = 1, olByReference = 4, olEmbeddeditem = 5, olOLE = 6 }
    public enum OlMailRecipientType { olOriginator = 0, olTo = 1, olCC = 2, olBCC = 3 }
    public enum OlMeetingRecipientType { olOrganizer = 0, olRequired = 1, olOptional = 2, olResource = 3 }
    public enum OlAccountType { olExchange = 0, olImap = 1, olPop3 = 2, olHttp = 3, olOtherAccount = 5 }
    public enum OlInspectorClose { olSave = 0, olDiscard = 1, olPromptForSave = 2 }
    public enum OlPane { olOutlookBar = 1, olFolderList = 2, olPreview = 3, olNavigationPane = 4, olToDoBar = 5 }
    /// <summary>
    /// The members take the implicit values 0 to 4 here, unlike Outlook, where
    /// olExchangeRemoteUserAddressEntry is 5, olSmtpAddressEntry is 30 and olOtherAddressEntry is
    /// 40, so a number read from Outlook does not match these names.
    /// </summary>
    public enum OlAddressEntryUserType { olExchangeUserAddressEntry, olExchangeDistributionListAddressEntry, olExchangeRemoteUserAddressEntry, olSmtpAddressEntry, olOtherAddressEntry }

    internal static class OlItemTypes
    {
        public static OlDefaultFolders DefaultFolderOf(OlItemType type)
            => type == OlItemType.olContactItem ? OlDefaultFolders.olFolderContacts
             : type == OlItemType.olAppointmentItem ? OlDefaultFolders.olFolderCalendar
             : type == OlItemType.olTaskItem ? OlDefaultFolders.olFolderTasks
             : OlDefaultFolders.olFolderDrafts;

        public static OlItemType ItemTypeOf(OlDefaultFolders folder)
            => folder == OlDefaultFolders.olFolderContacts ? OlItemType.olContactItem
             : folder == OlDefaultFolders.olFolderCalendar ? OlItemType.olAppointmentItem
             : folder == OlDefaultFolders.olFolderTasks ? OlItemType.olTaskItem
             : OlItemType.olMailItem;

        public static OlItemType ItemTypeOf(string messageClass)
            => messageClass.StartsWith("IPM.Contact") ? OlItemType.olContactItem
             : messageClass.StartsWith("IPM.Appointment") ? OlItemType.olAppointmentItem
             : messageClass.StartsWith("IPM.Task") ? OlItemType.olTaskItem
             : OlItemType.olMailItem;
    }
}
