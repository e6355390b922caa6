/// <summary>
/// A constant class containing messages related to notifications and error handling.
/// </summary>
// ReSharper disable InconsistentNaming
namespace braraVio.Outlook.Synchronisation.Shared.Constants.Syncing
{
    /// <summary>
    /// Specific messages and error handling according to German locale.
    /// </summary>
    public class SyncingInfoDe
    {
        /// <summary>
        /// <see cref="Databases.Orgnice.ItemsTransformer.IsImplemented(int)"/>
        /// </summary>
        public const string NoConnection = "Bitte stellen Sie eine Verbindung zwischen braraVio und Outlook her:\r\n" +
                                           "Betätigen Sie in braraVio die Schaltfläche \"Extras - Mit MS Outlook verbinden\".";

        /// <summary>
        /// <see cref="Databases.Orgnice.ItemsTransformer.IsImplemented(int)"/>
        /// </summary>
        public const string NotInitialized = "Die Initialisierung ist noch nicht abgeschlossen.\r\n" +
                                             "Warten Sie einige Zeit und versuchen es erneut.";

        /// <summary>
        /// For p/Invokes and LATEBINDING/IDispatch-implementations.
        /// </summary>
        public const string WrongParameter = "Der übergebene Parameter hat einen anderen Typ als {0}.";

        /// <summary>
        /// <see cref="Databases.Orgnice.ItemsTransformer.SelectTable"/>
        /// </summary>
        public const string WrongTable = "Die Tabelle ist falsch: {0}.";

        /// <summary>
        /// OlStore <see cref="Managers.Connection.OlConnectionManager.GetStoreIfMissing(string)"/>
        /// </summary>
        public const string MissingAccount = "Das Konto \"{0}\" fehlt im Outlook Store-Objekte im aktuellen Profil!\r\n";

        /// <summary>
        /// OlFolder <see cref="Shared.Helpers.Extensions.Outlook.OlFolder.GetOlTargetFolder"/>
        /// OlFolder <see cref="Managers.Repositories.Outlook.OlFolderRepository.GetOlTargetFolder"/>
        /// </summary>
        public const string MissingFolderName = "Der Ordnername ist nicht definiert.\r\n";

        /// <summary>
        /// OlFolder <see cref="Shared.Helpers.Extensions.Outlook.OlFolder.GetOlTargetFolder"/>
        /// </summary>
        public const string CheckProperties = "Überprüfen Sie die Einstellungen in den privaten Eigenschaften des Benutzers: {0} oder {1}.";

        /// <summary>
        /// The result message of the synchronization.
        /// </summary>
        public const string SyncResult = "\nVon insgesamt {0} Datensätzen wurden {1} geänderte Datensätze synchronisiert.";

        /// <summary>
        /// Message if the table of the outlook user property is different from the selected table.
        /// </summary>
        public const string CheckTable = "Sie möchten Daten in die Tabelle {0} einfügen, aber diese Daten existieren bereits in der Tabelle {1}.";

        /// <summary>
        /// OlItem <see cref="Databases.Orgnice.ItemsSaver.AppointmentSaver"/>
        /// </summary>
        public const string ActivityPropertiesWrongValue = "Die Eigenschaften besitzen falsche Werte.\n" +
                                                           "Überprüfen Sie bitte die Eigenschaften: {0} in der Tabelle \"{1}\"";

        /// <summary>
        /// Information about a new activity type, possibly for a newer version of orgnice.
        /// </summary>
        /// <seealso cref="Databases.Orgnice.ItemsSaver.AppointmentSaver"/>
        /// <seealso cref="Databases.Orgnice.ItemsTransformer.IsImplemented(int)"/>
        /// <seealso cref="System.NotImplementedException"/>
        public const string WrongActivityType = "Für diese Aktivität mit dem Typ \"{0}\" gibt es keine Implementierung.\n" +
                                                "Bitte wählen Sie die Aktivität mit einem anderen Typ zum Synchronisieren aus.";

        /// <summary>
        /// The exception message of <see cref="System.ArgumentNullException"/>.
        /// </summary>
        public const string NullArrays = "Ein oder beide Arrays sind null: {0}, {1}";

        /// <summary>
        /// The specific execution of the outlook API has failed.
        /// </summary>
        public const string ConvertingFailed = "Das Konvertieren von Outlook-Elementen in ein 2D-Objektarray ist fehlgeschlagen.";

        /// <summary>
        /// Invalid DateTime format.
        /// </summary>
        public const string DateTimeFormatException = "Die Variable enthält keine gültige Zeichenfolgendarstellung von Datum und Uhrzeit.";

        /// <summary>
        /// <see cref="System.NotImplementedException"/>
        /// </summary>
        public const string LinkedOlItem = "Dieses Outlook-Element ist bereits mit einem Datensatz in Ihrer braraVio-Datenbank verknüpft und wurde jetzt erneut synchronisiert sowie in braraVio Data positioniert.";

        /// <summary>
        /// <see cref="System.NotImplementedException"/>
        /// </summary>
        public const string NotImplemented = "Die Operation für diesen Objekt: {0} ist nicht implementiert.";

        /// <summary>
        /// <see cref="Databases.Outlook.OlContactFolder.Create(braraVio.Outlook.Synchronisation.Services.BindingModels.Outlook.OlItemModel[,], braraVio.Outlook.Synchronisation.Services.BindingModels.Outlook.OlItemModel)"/>
        /// </summary>
        public const string ContactFolderNotPossible = "Die Kontaktablage ist aus dem aktuellen Kontakte-Ordner nicht möglich. Bitte aktivieren Sie den Ordner \"{0}\", der für die Synchronisation von Kontakten mit Ihrer braraVio-Datenbank konfiguriert ist.";

        /// <summary>
        /// Storing appointments from the current calendar is not possible.
        /// </summary>
        public const string AppointmentFolderNotPossible = "Die Terminablage ist aus dem aktuellen Kalender nicht möglich. Bitte aktivieren Sie den Kalender \"{0}\", der für die Synchronisation von Terminen mit Ihrer braraVio-Datenbank konfiguriert ist.";

        /// <summary>
        /// Warning when the license number is not correct.
        /// </summary>
        public const string FeaturecodeOLOLSMissing = "Sie können keine Massensynchronization mit MS Outlook starten, da Sie keine Lizenz für diese Funktionalität besitzen. In Ihrer Lizenznummer fehlt der Featurecode OSOLS. Bitte kontaktieren Sie Ihren Fachhändler oder den Hersteller der Software.";

        /// <summary>
        /// Information about the unimplementation of the feature.
        /// </summary>
        /// <seealso cref="System.NotImplementedException"/>
        public const string RecurringAppointmentsNotPossible = "Die Ablage von Serienterminen ist aktuell nicht möglich. Sie wird in einer zukünftigen Version von OutlookSync unterstützt.";

        /// <summary>
        /// Syncing status and control text.
        /// </summary>
        public const string InstalledGSOLS = "braraVio Outlook Synchronisation kann nicht ausgeführt werden, während eine ältere Version des AddOns installiert ist.";
    }
}
