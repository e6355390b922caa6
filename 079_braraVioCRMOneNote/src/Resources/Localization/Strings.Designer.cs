namespace braraVio.CRM.OneNote.Resources.Localization {
    /// <summary>
    ///   Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
    /// </summary>
    // Diese Klasse wurde von der StronglyTypedResourceBuilder automatisch generiert
    // -Klasse über ein Tool wie ResGen oder Visual Studio automatisch generiert.
    // Um einen Member hinzuzufügen oder zu entfernen, bearbeiten Sie die ".ResX"-Datei und führen dann ResGen
    // mit der /str-Option erneut aus, oder Sie erstellen Ihr VS-Projekt neu.
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    public class Strings {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Strings() {
        }
        
        /// <summary>
        ///   Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("braraVio.CRM.OneNote.Resources.Localization.Strings", typeof(Strings).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
        ///   Ressourcenzuordnungen, die diese stark typisierte Ressourcenklasse verwenden.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die braraVio.CRM.OneNote ähnelt.
        /// </summary>
        public static string AppTitle {
            get {
                return ResourceManager.GetString("AppTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Abbrechen ähnelt.
        /// </summary>
        public static string Button_Cancel {
            get {
                return ResourceManager.GetString("Button_Cancel", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die _Schließen ähnelt.
        /// </summary>
        public static string Button_Close {
            get {
                return ResourceManager.GetString("Button_Close", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Neue Akte anlegen ähnelt.
        /// </summary>
        public static string Button_CreateNewFileCard {
            get {
                return ResourceManager.GetString("Button_CreateNewFileCard", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die OK ähnelt.
        /// </summary>
        public static string Button_OK {
            get {
                return ResourceManager.GetString("Button_OK", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die E_xistierende öffnen ähnelt.
        /// </summary>
        public static string Button_ShowExistingFileCard {
            get {
                return ResourceManager.GetString("Button_ShowExistingFileCard", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Vorhandene aktuali_sieren ähnelt.
        /// </summary>
        public static string Button_UpdateExistingFileCard {
            get {
                return ResourceManager.GetString("Button_UpdateExistingFileCard", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Kontaktaktivitäten ähnelt.
        /// </summary>
        public static string Card_Activities {
            get {
                return ResourceManager.GetString("Card_Activities", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Im Aktenkarteikartenregister &apos;Kontaktaktivitäten&apos; ist aktuell ausgeschaltet. Aktivieren Sie den Schalter &apos;Einblenden&apos;, um Kontaktaktivitäten aufnehmen zu können. ähnelt.
        /// </summary>
        public static string Card_ActivitiesOutputOff {
            get {
                return ResourceManager.GetString("Card_ActivitiesOutputOff", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Anschrift ähnelt.
        /// </summary>
        public static string Card_AddressAttributes {
            get {
                return ResourceManager.GetString("Card_AddressAttributes", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Im Aktenkarteikartenregister &apos;Personenmerkmale&apos; ist aktuell ausgeschaltet. Aktivieren Sie den Schalter &apos;Einblenden&apos;, um Personenmerkmale aufnehmen zu können. ähnelt.
        /// </summary>
        public static string Card_ContactOutputOff {
            get {
                return ResourceManager.GetString("Card_ContactOutputOff", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Aktivitäten ähnelt.
        /// </summary>
        public static string CheckBox_Activities {
            get {
                return ResourceManager.GetString("CheckBox_Activities", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Personen ähnelt.
        /// </summary>
        public static string CheckBox_Contacts {
            get {
                return ResourceManager.GetString("CheckBox_Contacts", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Links zum Öffnen eines Adressdatensatzes erstellen ähnelt.
        /// </summary>
        public static string CheckBox_CreateHyperlinks {
            get {
                return ResourceManager.GetString("CheckBox_CreateHyperlinks", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Nur folgende Aktivitätentypen einbeziehen: ähnelt.
        /// </summary>
        public static string CheckBox_FollowingActivityTypes {
            get {
                return ResourceManager.GetString("CheckBox_FollowingActivityTypes", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Vermerke ähnelt.
        /// </summary>
        public static string CheckBox_Memos {
            get {
                return ResourceManager.GetString("CheckBox_Memos", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Nur seit: ähnelt.
        /// </summary>
        public static string CheckBox_OnlySince {
            get {
                return ResourceManager.GetString("CheckBox_OnlySince", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Gelöschte Kontakte einbeziehen ähnelt.
        /// </summary>
        public static string CheckBox_RetiredContacts {
            get {
                return ResourceManager.GetString("CheckBox_RetiredContacts", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die braraVio.CRM für OneNote: Die Initialisierung war nicht erfolgreich! Überprüfen Sie das Log auf mögliche Ursachen. ähnelt.
        /// </summary>
        public static string Err_NotInitialized {
            get {
                return ResourceManager.GetString("Err_NotInitialized", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Bitte deaktivieren Sie das Öffnen von OneNote-Akten im Programm OneNote-Aktion (Daten) oder im Programm Einstellungen Dialog Plug-Ins und starten sie braraVio.CRM neu. ähnelt.
        /// </summary>
        public static string Err_OfficeNotSupported {
            get {
                return ResourceManager.GetString("Err_OfficeNotSupported", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Bitte wählen Sie ein Ziel aus! ähnelt.
        /// </summary>
        public static string Err_SectionNotSelected {
            get {
                return ResourceManager.GetString("Err_SectionNotSelected", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Weitere Infos ähnelt.
        /// </summary>
        public static string Expander_MoreInfo {
            get {
                return ResourceManager.GetString("Expander_MoreInfo", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Welche Aktenkarteikarte soll in OneNote angelegt werden? ähnelt.
        /// </summary>
        public static string Group_RecordCardToAddress {
            get {
                return ResourceManager.GetString("Group_RecordCardToAddress", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Es können folgende Elemente in braraVio.CRM gespeichert werden: ähnelt.
        /// </summary>
        public static string Group_SelectElements {
            get {
                return ResourceManager.GetString("Group_SelectElements", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Die Daten werden gesammelt. ähnelt.
        /// </summary>
        public static string Info_PleaseWait {
            get {
                return ResourceManager.GetString("Info_PleaseWait", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Unter diesem Namen existiert in OneNote bereits eine Akte. ähnelt.
        /// </summary>
        public static string Label_FileCardExists {
            get {
                return ResourceManager.GetString("Label_FileCardExists", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Folgender Fehler ist aufgetreten: ähnelt.
        /// </summary>
        public static string Label_FollowingError {
            get {
                return ResourceManager.GetString("Label_FollowingError", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Im Anschriftenregister im großen braraVio.CRM wird gerade folgende Tätigkeit ausgeführt: ähnelt.
        /// </summary>
        public static string Label_FollowingProcesses {
            get {
                return ResourceManager.GetString("Label_FollowingProcesses", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Hinweis ähnelt.
        /// </summary>
        public static string Label_Note {
            get {
                return ResourceManager.GetString("Label_Note", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Bitte wählen Sie einen Abschnitt von Notizbucksliste. ähnelt.
        /// </summary>
        public static string Label_SelectSection {
            get {
                return ResourceManager.GetString("Label_SelectSection", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Bitte wählen Sie einen Abschnitt von Notizbucksliste. ähnelt.
        /// </summary>
        public static string Label_SelectSectionRc {
            get {
                return ResourceManager.GetString("Label_SelectSectionRc", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Daten in meinen OneNote-Notizbücher speichern in diesen Abschnitt im nächsten Mal ohne ändern. ähnelt.
        /// </summary>
        public static string Label_SendToSameLocation {
            get {
                return ResourceManager.GetString("Label_SendToSameLocation", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Daten in meinen OneNote-Notizbücher speichern in diesen Abschnitt im nächsten Mal ohne ändern. ähnelt.
        /// </summary>
        public static string Label_SendToSameLocationRc {
            get {
                return ResourceManager.GetString("Label_SendToSameLocationRc", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die OneNote Daten speichern in ähnelt.
        /// </summary>
        public static string Label_StorageLocation {
            get {
                return ResourceManager.GetString("Label_StorageLocation", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Akten speichern in ähnelt.
        /// </summary>
        public static string Label_StorageLocationRc {
            get {
                return ResourceManager.GetString("Label_StorageLocationRc", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Folgender Fehler ist aufgetreten: Unbekannte Ursache ähnelt.
        /// </summary>
        public static string Label_UnknownError {
            get {
                return ResourceManager.GetString("Label_UnknownError", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Aktuelle Anschrift ähnelt.
        /// </summary>
        public static string Radio_CurrentAddress {
            get {
                return ResourceManager.GetString("Radio_CurrentAddress", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Aktuelle Seite im Auftrag ähnelt.
        /// </summary>
        public static string Radio_CurrentPage {
            get {
                return ResourceManager.GetString("Radio_CurrentPage", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Neue Seite im Auftrag ähnelt.
        /// </summary>
        public static string Radio_NewPage {
            get {
                return ResourceManager.GetString("Radio_NewPage", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Ausgewählte Anschriften (Cockpit) ähnelt.
        /// </summary>
        public static string Radio_SelectedAddresses {
            get {
                return ResourceManager.GetString("Radio_SelectedAddresses", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Sie benötigen für diese Operation einen gültigen Freischaltcode. Bitte installieren Sie zuerst einen gültigen Freischaltcode und starten Sie 'braraVio.CRM' neu! ähnelt.
        /// </summary>
        public static string Warn_FeatureCodeRequired {
            get {
                return ResourceManager.GetString("Warn_FeatureCodeRequired", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Ihr aktueller Freischaltcode unterstützt diese Funktion nicht. ähnelt.
        /// </summary>
        public static string Warn_LicenseNotSupported {
            get {
                return ResourceManager.GetString("Warn_LicenseNotSupported", resourceCulture);
            }
        }
    }
}
