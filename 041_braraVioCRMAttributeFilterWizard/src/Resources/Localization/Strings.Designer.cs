#pragma warning disable 1591

namespace braraVio.CRM.AttributeFilterWizard.UI.Resources.Localization {
    
    
    /// <summary>
    ///   Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
    /// </summary>
    // Diese Klasse wurde von der StronglyTypedResourceBuilder automatisch generiert
    // -Klasse über ein Tool wie ResGen oder Visual Studio automatisch generiert.
    // Um einen Member hinzuzufügen oder zu entfernen, bearbeiten Sie die .ResX-Datei und führen Sie dann ResGen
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
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("braraVio.CRM.AttributeFilterWizard.UI.Resources.Localization.Strings", typeof(Strings).Assembly);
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
        ///   Sucht eine lokalisierte Zeichenfolge, die Alle Rechte vorbehalten. ähnelt.
        /// </summary>
        public static string About_AllRightsReserved {
            get {
                return ResourceManager.GetString("About_AllRightsReserved", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Programmierung ähnelt.
        /// </summary>
        public static string About_Coding {
            get {
                return ResourceManager.GetString("About_Coding", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Idee ähnelt.
        /// </summary>
        public static string About_Concept {
            get {
                return ResourceManager.GetString("About_Concept", resourceCulture);
            }
        }

        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge für den Copyright-Hinweis.
        /// </summary>
        public static string About_Copyright {
            get {
                return ResourceManager.GetString("About_Copyright", resourceCulture);
            }
        }

        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Programmierhinweise ähnelt.
        /// </summary>
        public static string About_Credits {
            get {
                return ResourceManager.GetString("About_Credits", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Grafikdesign ähnelt.
        /// </summary>
        public static string About_GraphicDesign {
            get {
                return ResourceManager.GetString("About_GraphicDesign", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Attributfilterassistent ähnelt.
        /// </summary>
        public static string About_ProgramName {
            get {
                return ResourceManager.GetString("About_ProgramName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Qualitätskontrolle ähnelt.
        /// </summary>
        public static string About_Qualitycontrol {
            get {
                return ResourceManager.GetString("About_Qualitycontrol", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Attributfilterassistent ähnelt.
        /// </summary>
        public static string AppTitle {
            get {
                return ResourceManager.GetString("AppTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Filter anwenden ähnelt.
        /// </summary>
        public static string Button_ApplyFilter {
            get {
                return ResourceManager.GetString("Button_ApplyFilter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Schließen ähnelt.
        /// </summary>
        public static string Button_Close {
            get {
                return ResourceManager.GetString("Button_Close", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Abgelaufen, Gelöschte und Entfernte ähnelt.
        /// </summary>
        public static string Button_ShowExpired {
            get {
                return ResourceManager.GetString("Button_ShowExpired", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die UND-Verknüpfung von Attributen in verschiedenen Tabellen ähnelt.
        /// </summary>
        public static string CheckBox_AndCondition {
            get {
                return ResourceManager.GetString("CheckBox_AndCondition", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Fehler beim Laden des Baums: ähnelt.
        /// </summary>
        public static string Error_LoadTreeFailed {
            get {
                return ResourceManager.GetString("Error_LoadTreeFailed", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Attribut ähnelt.
        /// </summary>
        public static string Header_Attribute {
            get {
                return ResourceManager.GetString("Header_Attribute", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Anzahl ähnelt.
        /// </summary>
        public static string Header_Count {
            get {
                return ResourceManager.GetString("Header_Count", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Gruppe ähnelt.
        /// </summary>
        public static string Header_Group {
            get {
                return ResourceManager.GetString("Header_Group", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Tabelle ähnelt.
        /// </summary>
        public static string Header_Table {
            get {
                return ResourceManager.GetString("Header_Table", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Inhalt ähnelt.
        /// </summary>
        public static string Header_Value {
            get {
                return ResourceManager.GetString("Header_Value", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Attribut ist bereits im aktuellen Filter enthalten. ähnelt.
        /// </summary>
        public static string Help_AlreadyInFilter {
            get {
                return ResourceManager.GetString("Help_AlreadyInFilter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Beschreibung ähnelt.
        /// </summary>
        public static string Help_Description {
            get {
                return ResourceManager.GetString("Help_Description", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Abgelaufen, Gelöschte und Entfernte anzeigen ähnelt.
        /// </summary>
        public static string Help_Expired {
            get {
                return ResourceManager.GetString("Help_Expired", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die grau ähnelt.
        /// </summary>
        public static string Help_FontGray {
            get {
                return ResourceManager.GetString("Help_FontGray", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die kursiv ähnelt.
        /// </summary>
        public static string Help_FontItalic {
            get {
                return ResourceManager.GetString("Help_FontItalic", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Bedeutung ähnelt.
        /// </summary>
        public static string Help_FontMeaning {
            get {
                return ResourceManager.GetString("Help_FontMeaning", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die rot ähnelt.
        /// </summary>
        public static string Help_FontRed {
            get {
                return ResourceManager.GetString("Help_FontRed", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die durchgestrichen ähnelt.
        /// </summary>
        public static string Help_FontStrikethrough {
            get {
                return ResourceManager.GetString("Help_FontStrikethrough", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Attribut ist nicht in der Konfiguration vorhanden oder wurde entfernt. ähnelt.
        /// </summary>
        public static string Help_NoInConfiguration {
            get {
                return ResourceManager.GetString("Help_NoInConfiguration", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Attribut ist redundant. ähnelt.
        /// </summary>
        public static string Help_Redundant {
            get {
                return ResourceManager.GetString("Help_Redundant", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Anzahl der Attribute gesamt ähnelt.
        /// </summary>
        public static string Label_AllAttributeCount {
            get {
                return ResourceManager.GetString("Label_AllAttributeCount", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Anzahl der markierten Datensätze: ähnelt.
        /// </summary>
        public static string Label_MarkedRecordCount {
            get {
                return ResourceManager.GetString("Label_MarkedRecordCount", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Anzahl der gewählten Attribute ähnelt.
        /// </summary>
        public static string Label_SelectedAttributeCount {
            get {
                return ResourceManager.GetString("Label_SelectedAttributeCount", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Anzahl der Baum-Elemente: ähnelt.
        /// </summary>
        public static string Label_TreeNodeCount {
            get {
                return ResourceManager.GetString("Label_TreeNodeCount", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die &lt;leer&gt; ähnelt.
        /// </summary>
        public static string Node_Empty {
            get {
                return ResourceManager.GetString("Node_Empty", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Benutzen Sie diese Software kostenlos, auch kommerziell! ähnelt.
        /// </summary>
        public static string Note_LicenseMissing {
            get {
                return ResourceManager.GetString("Note_LicenseMissing", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Die Datenbank ist keine SQL-Datenbank. ähnelt.
        /// </summary>
        public static string Note_SqlDatabaseRequired {
            get {
                return ResourceManager.GetString("Note_SqlDatabaseRequired", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Der Filter kann nicht angewendet werden, weil die dafür notwendigen SQL-Sichten fehlen (Configuration.xml / SqlViews). ähnelt.
        /// </summary>
        public static string Note_SqlViewsMissing {
            get {
                return ResourceManager.GetString("Note_SqlViewsMissing", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Mit UND verknüpft: Attribute, die zum selben Datensatz gehören sollen, müssen mindestens einen gemeinsamen Wert haben. ähnelt.
        /// </summary>
        public static string ToolTip_AndCondition {
            get {
                return ResourceManager.GetString("ToolTip_AndCondition", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Filterung in der Datenbank durchführen ähnelt.
        /// </summary>
        public static string ToolTip_ApplyFilter {
            get {
                return ResourceManager.GetString("ToolTip_ApplyFilter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Alle gewählten Attribute löschen ähnelt.
        /// </summary>
        public static string ToolTip_ClearAll {
            get {
                return ResourceManager.GetString("ToolTip_ClearAll", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Abgelaufen, Gelöschte und Entfernte Attribute anzeigen ähnelt.
        /// </summary>
        public static string ToolTip_ShowExpired {
            get {
                return ResourceManager.GetString("ToolTip_ShowExpired", resourceCulture);
            }
        }
    }
}
