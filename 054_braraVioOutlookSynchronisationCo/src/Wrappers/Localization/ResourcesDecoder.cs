/*
 * Exposes each localized resource string as a static property. Each property reads the value from
 * Resx and passes it through ResourceUtils.DecodeEscapes, so backslash escape sequences written in
 * the stored text become real characters. Nothing is cached: every read repeats both the lookup
 * and the decoding.
 */
using braraVio.Outlook.Synchronisation.Common.Utilities;

using Resx = braraVio.Outlook.Synchronisation.API.Properties.Resources;

namespace braraVio.Outlook.Synchronisation.Common.Wrappers.Localization
{
    /// <summary>
    /// Every member is static and the class has no fields, so an instance carries no state and
    /// callers read the values directly, for example ResourcesDecoder.Title.
    /// </summary>
    public class ResourcesDecoder
    {
        /// <summary>
        /// Worked example: stored text "A\nB" is four characters, backslash and n included. After
        /// decoding it reads "A", a newline and "B", so multi-line text can be kept on a single
        /// resource line.
        /// </summary>
        public static string AboutSynchronization => ResourceUtils.DecodeEscapes(Resx.AboutSynchronization);
        public static string ActivityPropertiesWrongValue => ResourceUtils.DecodeEscapes(Resx.ActivityPropertiesWrongValue);
        public static string AppointmentFolderNotPossible => ResourceUtils.DecodeEscapes(Resx.AppointmentFolderNotPossible);
        /// <summary>
        /// Because the lookup and decoding run on every read, a caller that uses a value inside a
        /// loop can read it once into a local to avoid repeating the work.
        /// </summary>
        public static string ApplicationName => ResourceUtils.DecodeEscapes(Resx.ApplicationName);
        public static string ButtonIsConnected => ResourceUtils.DecodeEscapes(Resx.ButtonIsConnected);
        public static string ButtonIsNotConnected => ResourceUtils.DecodeEscapes(Resx.ButtonIsNotConnected);
        /// <summary>
        /// "\t" in the stored text decodes to a tab and "\\" decodes to a single backslash. A
        /// literal backslash therefore has to be stored doubled.
        /// </summary>
        public static string CancelSynchronization => ResourceUtils.DecodeEscapes(Resx.CancelSynchronization);
        public static string CheckProperties => ResourceUtils.DecodeEscapes(Resx.CheckProperties);
        public static string CheckTable => ResourceUtils.DecodeEscapes(Resx.CheckTable);
        public static string CloseTrayIcon => ResourceUtils.DecodeEscapes(Resx.CloseTrayIcon);
        public static string ComparisonCancelled => ResourceUtils.DecodeEscapes(Resx.ComparisonCancelled);
        public static string ContactFolderNotPossible => ResourceUtils.DecodeEscapes(Resx.ContactFolderNotPossible);
        public static string ConvertingFailed => ResourceUtils.DecodeEscapes(Resx.ConvertingFailed);
        public static string Copyright => ResourceUtils.DecodeEscapes(Resx.Copyright);
        public static string CorruptTemplateExceptionMessage => ResourceUtils.DecodeEscapes(Resx.CorruptTemplateExceptionMessage);
        public static string Current => ResourceUtils.DecodeEscapes(Resx.Current);
        /// <summary>
        /// Regex.Unescape throws ArgumentException when the stored text ends with a lone backslash.
        /// That exception surfaces in the code reading this property, not when the resources load.
        /// </summary>
        public static string DateTimeFormatException => ResourceUtils.DecodeEscapes(Resx.DateTimeFormatException);
        public static string DocumentFolder => ResourceUtils.DecodeEscapes(Resx.DocumentFolder);
        public static string DocumentLinkNameProperty => ResourceUtils.DecodeEscapes(Resx.DocumentLinkNameProperty);
        /// <summary>
        /// A single backslash meant as a path separator is consumed as an escape. Stored text
        /// "C:\temp" decodes to "C:", a tab and "emp", so any text meant as a path needs its
        /// backslashes doubled.
        /// </summary>
        public static string DocumentSaveLocationProperty => ResourceUtils.DecodeEscapes(Resx.DocumentSaveLocationProperty);
        public static string DocumentSavePathProperty => ResourceUtils.DecodeEscapes(Resx.DocumentSavePathProperty);
        public static string ExpressionNotProperty => ResourceUtils.DecodeEscapes(Resx.ExpressionNotProperty);
        public static string FeaturecodeOLOLSMissing => ResourceUtils.DecodeEscapes(Resx.FeaturecodeOLOLSMissing);
        public static string FeatureDeleteFailed => ResourceUtils.DecodeEscapes(Resx.FeatureDeleteFailed);
        /// <summary>
        /// Escapes in the stored text are already consumed when the caller receives the value. Text
        /// that must still contain a backslash after this property returns needs it doubled in the
        /// resource.
        /// </summary>
        public static string FileCounterSuffixPattern => ResourceUtils.DecodeEscapes(Resx.FileCounterSuffixPattern);
        /// <summary>
        /// Regex.Unescape only acts on backslash sequences. Braces pass through untouched, so
        /// placeholders such as {0} survive for a later string.Format call.
        /// </summary>
        public static string FilterQueryTemplate => ResourceUtils.DecodeEscapes(Resx.FilterQueryTemplate);
        public static string Initial => ResourceUtils.DecodeEscapes(Resx.Initial);
        public static string InitializationCancelled => ResourceUtils.DecodeEscapes(Resx.InitializationCancelled);
        public static string InstalledGSOLS => ResourceUtils.DecodeEscapes(Resx.InstalledGSOLS);
        /// <summary>
        /// Hexadecimal escapes are decoded as well: "\x41" in the stored text becomes "A".
        /// </summary>
        public static string InvalidCastTo2D => ResourceUtils.DecodeEscapes(Resx.InvalidCastTo2D);
        public static string IsConnectedInfo => ResourceUtils.DecodeEscapes(Resx.IsConnectedInfo);
        public static string IsNotConnectedInfo => ResourceUtils.DecodeEscapes(Resx.IsNotConnectedInfo);
        public static string ItemIsNotLinkedError => ResourceUtils.DecodeEscapes(Resx.ItemIsNotLinkedError);
        public static string LinkedOlItem => ResourceUtils.DecodeEscapes(Resx.LinkedOlItem);
        /// <summary>
        /// When the stored text contains no backslash, Regex.Unescape returns the same string
        /// instance, so decoding costs a scan and no copy.
        /// </summary>
        public static string LblButtonDeleteAfterFiling => ResourceUtils.DecodeEscapes(Resx.LblButtonDeleteAfterFiling);
        public static string LblButtonDirectFilling => ResourceUtils.DecodeEscapes(Resx.LblButtonDirectFilling);
        public static string LblButtonOrgPosition => ResourceUtils.DecodeEscapes(Resx.LblButtonOrgPosition);
        public static string LblButtonSearchBoth => ResourceUtils.DecodeEscapes(Resx.LblButtonSearchBoth);
        public static string LblButtonSearchRecipient => ResourceUtils.DecodeEscapes(Resx.LblButtonSearchRecipient);
        public static string LblButtonSearchSender => ResourceUtils.DecodeEscapes(Resx.LblButtonSearchSender);
        public static string LblButtonSelectFirstMatch => ResourceUtils.DecodeEscapes(Resx.LblButtonSelectFirstMatch);
        public static string LblButtonShowHiddenRecords => ResourceUtils.DecodeEscapes(Resx.LblButtonShowHiddenRecords);
        public static string LblButtonStoreMessageAsDocument => ResourceUtils.DecodeEscapes(Resx.LblButtonStoreMessageAsDocument);
        public static string LblButtonToggleDirectMode => ResourceUtils.DecodeEscapes(Resx.LblButtonToggleDirectMode);
        /// <summary>
        /// An empty resource value skips Regex entirely and is returned as the empty string itself.
        /// </summary>
        public static string LblButtonToggleView => ResourceUtils.DecodeEscapes(Resx.LblButtonToggleView);
        public static string LblGroupAssignments => ResourceUtils.DecodeEscapes(Resx.LblGroupAssignments);
        public static string LblGroupOptions => ResourceUtils.DecodeEscapes(Resx.LblGroupOptions);
        public static string LblGroupPosition => ResourceUtils.DecodeEscapes(Resx.LblGroupPosition);
        public static string LblGroupSearch => ResourceUtils.DecodeEscapes(Resx.LblGroupSearch);
        public static string LblGroupView => ResourceUtils.DecodeEscapes(Resx.LblGroupView);
        public static string LblTabArchive => ResourceUtils.DecodeEscapes(Resx.LblTabArchive);
        public static string MissingAccount => ResourceUtils.DecodeEscapes(Resx.MissingAccount);
        public static string MissingFolderName => ResourceUtils.DecodeEscapes(Resx.MissingFolderName);
        /// <summary>
        /// A null resource value is passed back as null, so callers formatting or measuring the
        /// result must allow for null.
        /// </summary>
        public static string NoConnection => ResourceUtils.DecodeEscapes(Resx.NoConnection);
        public static string NoConnectionOld => ResourceUtils.DecodeEscapes(Resx.NoConnectionOld);
        public static string NoRecordsToSave => ResourceUtils.DecodeEscapes(Resx.NoRecordsToSave);
        public static string NoOlItemsToSave => ResourceUtils.DecodeEscapes(Resx.NoOlItemsToSave);
        public static string NoRootRecord => ResourceUtils.DecodeEscapes(Resx.NoRootRecord);
        public static string NotImplemented => ResourceUtils.DecodeEscapes(Resx.NotImplemented);
        public static string NotInitialized => ResourceUtils.DecodeEscapes(Resx.NotInitialized);
        public static string NotMemberAccessExpression => ResourceUtils.DecodeEscapes(Resx.NotMemberAccessExpression);
        /// <summary>
        /// "\r\n" in the stored text is two escapes and decodes to the two characters carriage
        /// return and line feed, which is the Windows line break.
        /// </summary>
        public static string NullArrays => ResourceUtils.DecodeEscapes(Resx.NullArrays);
        public static string OutlookFavoriteMissingWarning => ResourceUtils.DecodeEscapes(Resx.OutlookFavoriteMissingWarning);
        public static string OutlookLinkedRecordMissingWarning => ResourceUtils.DecodeEscapes(Resx.OutlookLinkedRecordMissingWarning);
        public static string OutlookMailExtensionWithDot => ResourceUtils.DecodeEscapes(Resx.OutlookMailExtensionWithDot);
        public static string RecordsSynchronizedError => ResourceUtils.DecodeEscapes(Resx.RecordsSynchronizedError);
        public static string RecurringAppointmentsNotPossible => ResourceUtils.DecodeEscapes(Resx.RecurringAppointmentsNotPossible);
        public static string ReloadingCancelled => ResourceUtils.DecodeEscapes(Resx.ReloadingCancelled);
        public static string StartSynchronization => ResourceUtils.DecodeEscapes(Resx.StartSynchronization);
        /// <summary>
        /// Every property follows the same two steps: a Resx lookup of the member with the same
        /// name, then DecodeEscapes. A new string must be added to Resx as well as here, or this
        /// line will not compile.
        /// </summary>
        public static string String_Appointments => ResourceUtils.DecodeEscapes(Resx.String_Appointments);
        public static string String_AppointmentStorage => ResourceUtils.DecodeEscapes(Resx.String_AppointmentStorage);
        public static string String_Contacts_Address => ResourceUtils.DecodeEscapes(Resx.String_Contacts_Address);
        public static string String_Contacts_ContactPerson => ResourceUtils.DecodeEscapes(Resx.String_Contacts_ContactPerson);
        public static string String_ContactStorage => ResourceUtils.DecodeEscapes(Resx.String_ContactStorage);
        public static string String_Emails => ResourceUtils.DecodeEscapes(Resx.String_Emails);
        public static string String_EmailStorage => ResourceUtils.DecodeEscapes(Resx.String_EmailStorage);
        public static string String_Meetings => ResourceUtils.DecodeEscapes(Resx.String_Meetings);
        public static string String_MeetingStorage => ResourceUtils.DecodeEscapes(Resx.String_MeetingStorage);
        /// <summary>
        /// The property name must match the Resx member exactly, underscores included, since the
        /// expression names that member directly.
        /// </summary>
        public static string String_TableForElementIsNotActivated => ResourceUtils.DecodeEscapes(Resx.String_TableForElementIsNotActivated);
        public static string SynchronizationAborted => ResourceUtils.DecodeEscapes(Resx.SynchronizationAborted);
        public static string SynchronizationComplete => ResourceUtils.DecodeEscapes(Resx.SynchronizationComplete);
        public static string SynchronizationResult => ResourceUtils.DecodeEscapes(Resx.SynchronizationResult);
        public static string SyncResult => ResourceUtils.DecodeEscapes(Resx.SyncResult);
        /// <summary>
        /// Tooltip and label values get the same decoding as message texts, so an escaped newline
        /// here also becomes a real line break in the displayed text.
        /// </summary>
        public static string TipConnectionStateButton => ResourceUtils.DecodeEscapes(Resx.TipConnectionStateButton);
        public static string TipDeleteAfterFilingButton => ResourceUtils.DecodeEscapes(Resx.TipDeleteAfterFilingButton);
        public static string TipDirectFillingButton => ResourceUtils.DecodeEscapes(Resx.TipDirectFillingButton);
        public static string TipOrgPositionButton => ResourceUtils.DecodeEscapes(Resx.TipOrgPositionButton);
        public static string TipSearchRecipientButton => ResourceUtils.DecodeEscapes(Resx.TipSearchRecipientButton);
        public static string TipSearchSenderAndRecipientButton => ResourceUtils.DecodeEscapes(Resx.TipSearchSenderAndRecipientButton);
        public static string TipSearchSenderButton => ResourceUtils.DecodeEscapes(Resx.TipSearchSenderButton);
        public static string TipSelectFirstMatchButton => ResourceUtils.DecodeEscapes(Resx.TipSelectFirstMatchButton);
        public static string TipShowHiddenRecordsButton => ResourceUtils.DecodeEscapes(Resx.TipShowHiddenRecordsButton);
        public static string TipStoreMessageAsDocumentButton => ResourceUtils.DecodeEscapes(Resx.TipStoreMessageAsDocumentButton);
        public static string TipToggleDirectModeButton => ResourceUtils.DecodeEscapes(Resx.TipToggleDirectModeButton);
        public static string TipToggleViewButton => ResourceUtils.DecodeEscapes(Resx.TipToggleViewButton);
        /// <summary>
        /// The decoded value depends only on what Resx returns at the moment of the read. If that
        /// result changes between reads, the next read reflects it.
        /// </summary>
        public static string Title => ResourceUtils.DecodeEscapes(Resx.Title);
        public static string UnableCastOutlookItem => ResourceUtils.DecodeEscapes(Resx.UnableCastOutlookItem);
        public static string WrongActivityType => ResourceUtils.DecodeEscapes(Resx.WrongActivityType);
        public static string WrongParameter => ResourceUtils.DecodeEscapes(Resx.WrongParameter);
        public static string WrongTable => ResourceUtils.DecodeEscapes(Resx.WrongTable);
        /// <summary>
        /// This member sits outside the alphabetical order of the others. Position has no effect,
        /// since each property is independent and evaluated only when read.
        /// </summary>
        public static string UninstallInstructionsLegacyAddOn => ResourceUtils.DecodeEscapes(Resx.UninstallInstructionsLegacyAddOn);
    }
}
