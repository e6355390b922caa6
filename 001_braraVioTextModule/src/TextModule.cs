using braraVio.Interop.DbServer;
using braraVio.TextModule;
using braraVio.TextModule.Model;
using braraVio.TextModule.ViewModel;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Net;
using System.Runtime.CompilerServices;

namespace braraVio.TextModule
{
    /// <summary>
    /// Loads groups and snippets into the view model and sets the title and labels. The view model
    /// constructor runs this, so it talks to the database before the window is shown.
    /// </summary>
    internal class BusinessLogic
    {
        #region Konstruktoren

        /// <summary>
        /// Standardkonstruktor
        /// </summary>
        internal BusinessLogic()
        {

        }

        /// <summary>
        /// Konstruktor für die BusinessLogic-Klasse
        /// </summary>
        /// <param name="vm">Das ViewModel</param>
        public BusinessLogic(ViewModule vm)
        {
            _vm = vm;
            // Initialize assumes _vm.OrgDb is already set, because ReadDataFromDatabase and
            // TranslateMe both go through it.
            Initialize();
        }

        #endregion Konstruktoren

        #region Methoden
        /// <summary>
        /// Entfernt die HTML-Tags aus der HTML-Sprache
        /// </summary>
        /// <param name="HTMLCode">Der HTML-Code</param>
        /// <returns>Der Text ohne HTML-Tags</returns>
        public string RemoveHTMLTags(string HTMLCode)
        {
            // Tags are stripped before entities are decoded, so escaped text such as "&lt;b&gt;"
            // stays as text. For example "&lt;b&gt;Hi&lt;/b&gt;" turns into "<b>Hi</b>".
            // The pattern removes anything from '<' to the next '>'. A lone '<' with no closing
            // '>' stays in the text.
            string stripped = System.Text.RegularExpressions.Regex.Replace(HTMLCode, "<[^>]*>", string.Empty);
            return WebUtility.HtmlDecode(stripped);
        }

        /// <summary>
        /// Initialisiert alle Eigenschaften
        /// </summary>
        /// <returns>True/Fals</returns>
        private bool Initialize()
        {
            try
            {
                ReadDataFromDatabase();

                // Elements holds one entry per snippet, so each group repeats. Keeping the first
                // element per (Gruppe, GruppeID) pair gives one row per group. A group with no
                // snippets produces no Element, so it never shows up in the group list.
                IEnumerable<Element> distinctElements = _vm.Elements.GroupBy(p => new { p.Gruppe, p.GruppeID }).Select(g => g.First());
                _vm.Elements_Group = new ObservableCollection<Element>(distinctElements);

                // Runs after loading because the title depends on the licence check against OrgDb.
                TranslateMe();
            }
            catch (Exception)
            {
                // The exception is rethrown unchanged, so a database error escapes the view model
                // constructor and the window is never built.
                throw;
            }

            return true;
        }

        /// <summary>
        /// Prüft, ob die Datenbankverbindung gültig ist
        /// </summary>
        /// <param name="orgDb">Die Datenbank</param>
        /// <returns>True/False</returns>
        private bool ValidateDatabase(Database orgDb)
        {
            bool returnValue = false;

            try
            {
                // Only the access matters: if reading Oid throws, the connection counts as
                // invalid.
                string Result = orgDb.Oid;

                returnValue = true;

            }
            catch (Exception)
            {
                System.Windows.MessageBox.Show("Es besteht keine Verbindung zur Datenbank", "Datenbank", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation);
                returnValue = false;
            }

            return returnValue;
        }

        /// <summary>
        /// Liest die Daten aus der Datenbank (Gruppen/Textbausteine)
        /// </summary>
        private void ReadDataFromDatabase()
        {
            _vm.Elements = new ObservableCollection<Model.Element>();

            // Hole zuerst die Gruppen
            Table table = _vm.OrgDb.Tables[tableNameMaster];
            // The result is two-dimensional: the first index selects the requested field (0 =
            // Gruppe, 1 = ID) and the second selects the row.
            Array TextbausteinGruppe = table.GetValues(new ParserRequest[]
                                                            {
                                                                _vm.OrgDb.Parser.CreateRequest("OSTBS_TextbausteinGruppe->Gruppe")
                                                                ,
                                                                _vm.OrgDb.Parser.CreateRequest("OSTBS_TextbausteinGruppe->ID")
                                                            }
                                                       );

            // GetLength(1) is the row count. If there are no groups, the loop does not run and
            // Elements stays empty.
            for (int i = 0; i < TextbausteinGruppe.GetLength(1); i++)
            {
                // ToString throws if a value comes back null.
                string gruppe = TextbausteinGruppe.GetValue(0, i).ToString();
                string gruppenID = TextbausteinGruppe.GetValue(1, i).ToString();

                // Jetzt, je Gruppe, die ausgewählte Gruppen-OID einsetzen zum Filtern
                table = _vm.OrgDb.Tables[tableNameDetail];

                // The group ID is placed between quotes inside the parser expression, so a quote
                // character in the ID would end the literal early.
                ParserRequest filter = _vm.OrgDb.Parser.CreateRequest("OSTBS_Textbaustein->TextbausteingruppenID=\"" + gruppenID + "\"");

                // This runs one query per group, and each query is filtered by that group's ID.
                Array Textbaustein = table.GetValues(new ParserRequest[]
                                                        {
                                                            _vm.OrgDb.Parser.CreateRequest("OSTBS_Textbaustein->Bezeichnung")
                                                            ,
                                                            _vm.OrgDb.Parser.CreateRequest("OSTBS_Textbaustein->Text")
                                                        }
                                                     , -1, OrgDbGetValuesEnum.orgDbGetValuesQueryBlockSize, filter);

                // Same layout as the group array: index 0 is Bezeichnung, index 1 is Text.
                for (int x = 0; x < Textbaustein.GetLength(1); x++)
                {
                    Element element = new Element();
                    element.Gruppe = gruppe;
                    element.GruppeID = gruppenID;
                    element.Bezeichnung = Textbaustein.GetValue(0, x).ToString();
                    element.Text = Textbaustein.GetValue(1, x).ToString();

                    _vm.Elements.Add(element);
                }
            }
        }

        /// <summary>
        /// Übersetzen vom Titel.
        /// </summary>
        private void TranslateMe()
        {
            // The title tells the user whether snippets will be returned as HTML or as plain text,
            // which depends on the licence feature.
            if (_vm.IsFeatureCodeValid)
            {
                _vm.Title = "braraVio Textbausteine - HTML-Modus mit Formartierungen";
            }
            else
            {
                _vm.Title = "braraVio Textbausteine - Textmodus ohne Formatierungen";
            }

            // Each label falls back to the German default text when the translation is missing or
            // empty.
            _vm.Label_Group = Translate("VBA:FMarkWizard.lblGroup|1c4cafce", "", "Gruppe");
            _vm.Label_TextModule = Translate("VBASource:OrgOffice.braraVioDb.Baustein", "", "Baustein");
            _vm.Label_Text = Translate("VBASource:OrgOffice.braraVioDb.Text", "", "Text");
            _vm.Content_Insert = Translate("VBASource:OrgOffice.braraVioDb.Einfuegen", "", "Einfügen");
            _vm.Content_Exit = Translate("VBASource:OrgOffice.braraVioDb.Beenden", "", "Beenden");
        }

        /// <summary>
        /// Sprach-Übersetzung
        /// </summary>
        /// <param name="identifier">Sprachtabelle/ID (z.B.: VBASource:OrgOffice.braraVio.Bestätigung)</param>
        /// <param name="param">Parameter, der ersetzt werden soll - z.B.: Funktionsnamen/Tabellennamen/Feldname..</param>
        /// <param name="defaultText">Standardtext, der angezeigt wird, wenn die Übersetzung nicht vorhanden ist.</param>
        /// <returns>Übersetzung</returns>
        private string Translate(string identifier, string param, string defaultText)
        {
            string result = string.Empty;

            // The identifier and param are inserted between quotes, giving for example
            // Translation("VBASource:OrgOffice.braraVioDb.Text", "").
            string request = @"Translation(""" + identifier + @""", """ + param + @""")";

            // A result that is not a string becomes null through 'as', which then triggers the
            // fallback below.
            result = _vm.OrgDb.Parser.CreateRequest(request).Evaluate() as string;

            if (string.IsNullOrEmpty(result))
            {
                result = defaultText;
            }

            return result;
        }

        #endregion Methoden

        #region private Membervariablen
        private const string tableNameMaster = "OSTBS_TextbausteinGruppe";
        private const string tableNameDetail = "OSTBS_Textbaustein";
        private ViewModule _vm;
        #endregion private Membervariablen
    }
}

namespace braraVio.TextModule
{
    /// <summary>
    /// Interaktionslogik für TextModule.xaml
    /// </summary>
    public partial class TextModule
    {
        #region Konstruktoren

        /// <summary>
        /// Konstruktor
        /// </summary>
        /// <param name="orgDb">Die Datenbank</param>
        public TextModule(braraVio.Interop.DbServer.Database orgDb)
        {
            try
            {
                // Reading Oid also checks the connection before any UI is created.
                if (orgDb == null || orgDb.Oid == null)
                    throw new ArgumentNullException("orgDb", "Es besteht keine Verbindung zur Datenbank.");

                InitializeComponent();

                _vm = new ViewModule(orgDb);
                DataContext = _vm;
            }

            catch (Exception ex)
            {
                // "throw ex" resets the stack trace to this line.
                throw ex;
            }
        }

        #endregion Konstruktoren

        #region Eigenschaften

        public bool IsEnabledMouseDoubleClickToInsert
        {
            // Throws if the window was not fully constructed, because this getter does not check
            // _vm for null the way Group does.
            get { return _vm.IsEnabledMouseDoubleClickToInsert; }
            set { _vm.IsEnabledMouseDoubleClickToInsert = value; }
        }

        /// <summary>
        /// Die Auswahl - Gruppe
        /// </summary>
        public string Group
        {
            get
            {
                if (_vm != null)
                {
                    return _vm.Group;
                }
                return "";
            }
        }

        /// <summary>
        /// Die Auswahl - Textbaustein
        /// </summary>
        public string TextModlue
        {
            get
            {
                if (_vm != null)
                {
                    return _vm.TextModlue;
                }
                return "";
            }
        }

        /// <summary>
        /// Der Text des ausgewählten Textbausteins (kann sein HTML (ist gut ) oder PlainText (eher schlecht)
        /// </summary>
        public string Text
        {
            get
            {
                if (_vm != null)
                {
                    return _vm.Text;
                }
                return "";
            }
        }

        /// <summary>
        /// Nur Text
        /// </summary>
        public string PlainText
        {
            get
            {
                // Unlike the other getters, this has no null check for _vm.
                return _vm.PlainText;
            }
        }

        /// <summary>
        /// Ist der Text des Textbausteins in HTML geschrieben (true) oder nur Klartext?
        /// </summary>
        public bool IsHTMLFormat
        {
            get {
                // True whenever decoding or tag removal changed anything. Plain text that contains
                // only entities such as "&amp;" therefore also counts as HTML.
                return PlainText != Text;
            }
        }

        /// <summary>
        /// Wurde ein Textbaustein ausgewählt?
        /// </summary>
        public bool IsSelected
        {
            get
            {
                if (_vm != null)
                {
                    return _vm.IsSelected;
                }
                return false;
            }
        }

        #endregion Eigenschaften

        #region private Membervariablen
        private ViewModule _vm;
        #endregion private Membervariablen

        #region Steuerelement EventHandler

        /// <summary>
        /// The editor starts in plain-text mode. CommandDisplay switches it to HTML when a snippet
        /// is selected.
        /// </summary>
        private void Window_Loaded(object sender, System.Windows.RoutedEventArgs e)
        {
            orgEditor.IsPlainText = true;
        }

        #endregion Steuerelement EventHandler
    }
}
