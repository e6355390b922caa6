using braraVio.Interop.DbServer;
using braraVio.TextModule.Model;
using braraVio.TextModule.ViewModel.Commands;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows.Input;

namespace braraVio.TextModule.ViewModel
{
    /// <summary>
    /// Das ViewModel für die WPF - Steuerelemente
    /// </summary>
    public class ViewModule : INotifyPropertyChanged
    {
        #region ICommands
        /// <summary>
        /// Ruft den Command ab, wenn man eine Gruppe auswählt (Laden der Textbausteine)
        /// </summary>
        public ICommand GroupChangedCommand
        {
            get
            {
                // Commands are created lazily the first time they are read, and then the same
                // instance is reused.
                if (_groupChangedCommand == null)
                    _groupChangedCommand = new CommandGroupChanged();

                return _groupChangedCommand;
            }
            set
            {
                _groupChangedCommand = value;
            }
        }

        /// <summary>
        /// Ruft den Command ab, wenn man einen Textbaustein in der Gruppe auswählt
        /// </summary>
        public ICommand DisplayCommand
        {
            get
            {
                if (_displayCommand == null)
                    _displayCommand = new CommandDisplay(this);

                return _displayCommand;
            }
            set
            {
                _displayCommand = value;
            }

        }

        /// <summary>
        /// Ruft den Command ab, für das Einfügen der Textzeile.
        /// </summary>
        public ICommand InsertCommand
        {
            get
            {
                if (_insertCommand == null)
                    _insertCommand = new CommandInsert(this);
                return _insertCommand;
            }
            set
            {
                _insertCommand = value;
            }
        }

        /// <summary>
        /// Ruft den Command ab, für das Beenden des Fensters.
        /// </summary>
        public ICommand ExitCommand
        {
            get
            {
                if (_exitCommand == null)
                    _exitCommand = new CommandExit();
                return _exitCommand;
            }
            set
            {
                _exitCommand = value;
            }
        }
        #endregion IComands

        #region ICommand_private Membervariable
        private ICommand _groupChangedCommand = null;
        private ICommand _displayCommand = null;
        private ICommand _insertCommand = null;
        private ICommand _exitCommand = null;
        #endregion ICommand_private Membervariablen

        #region INotifyProperty
        /// <summary>
        /// INotifyPropertyChanged - Event
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// INotifyPropertyChanged - Methode
        /// </summary>
        /// <param name="propertyName">Der Propertyname</param>
        protected void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            // This is called only from the collection and selection setters. Title and the label
            // properties are plain auto-properties that raise no change notification, so they must
            // be set before the binding first reads them, which happens in the constructor.
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
        #endregion INotifyProperty

        #region Konstruktoren

        /// <summary>
        /// Standardkonstruktor
        /// </summary>
        internal ViewModule()
        {
        }

        /// <summary>
        /// Konstruktor mit der Datenbank als Parameter
        /// </summary>
        /// <param name="orgDb">Die Datenbank</param>
        public ViewModule(braraVio.Interop.DbServer.Database orgDb)
        {
            this.OrgDb = orgDb;
            // This must come after OrgDb is set, because the BusinessLogic constructor loads data
            // through it immediately.
            _businessLogic = new BusinessLogic(this);
        }
        #endregion Konstruktoren

        #region Eigenschaften

        /// <summary>
        /// Aktiviert/Deaktiviert das Einfügen des Textbausteins per Doppelklick
        /// </summary>
        private bool _isEnabledMouseDoubleClickToInsert = true;
        /// <summary>
        /// This setting is only stored here.
        /// </summary>
        public bool IsEnabledMouseDoubleClickToInsert
        {
            get { return _isEnabledMouseDoubleClickToInsert; }
            set {  _isEnabledMouseDoubleClickToInsert = value; }
        }

        /// <summary>
        /// Ruft den an das Fenster gebundenen Titel mit dem Versionstyp (HTML oder Nur Text) ab
        /// </summary>
        public string Title { get; set; }

        /// <summary>
        /// Ruft die Datenbank ab
        /// </summary>
        public braraVio.Interop.DbServer.Database OrgDb { get; set; }

        /// <summary>
        /// Ruft die beim Start hin geladene/herausgesuchte Liste an Datensätzen ab (erste Vorfilterung - beim Start geladen)
        /// </summary>
        private ObservableCollection<Element> _elements = new ObservableCollection<Element>();
        public ObservableCollection<Element> Elements
        {
            get { return _elements; }
            set
            {
                // Replacing the whole collection, not changing its contents, is what raises the
                // notification the ListViews need to rebind.
                _elements = value;
                OnPropertyChanged(nameof(Elements));
            }
        }

        /// <summary>
        /// Ruft die, aus der ersten Vorfilterung geladenen Datensätze, heraus gesucht nach Gruppe, heraus
        /// und erzeugt eine unique Liste dieser Datensätze
        /// </summary>
        private ObservableCollection<Element> _elements_Gruppe = new ObservableCollection<Element>();
        public ObservableCollection<Element> Elements_Group
        {
            get { return _elements_Gruppe; }
            set
            {
                _elements_Gruppe = value;
                OnPropertyChanged(nameof(Elements_Group));
            }
        }

        /// <summary>
        /// Ruft die, aus der anklick auf die Gruppe gelandete Liste an Datensätze ab (damit wird die ListView
        /// gelegt)
        /// </summary>
        private ObservableCollection<Element> _elements_TextModule = new ObservableCollection<Element>();
        public ObservableCollection<Element> Elements_TextModule
        {
            get { return _elements_TextModule; }
            set
            {
                _elements_TextModule = value;
                OnPropertyChanged(nameof(Elements_TextModule));
            }
        }

        /// <summary>
        /// Ruft die ausgewählte Gruppe (zum einfärben in der Listview) ab
        /// </summary>
        private Element _selectedItem_Group;
        public Element SelectedItem_Group
        {
            get { return _selectedItem_Group; }
            set
            {
                // The group ListView sets this through its binding before its SelectionChanged
                // trigger runs CommandGroupChanged, which reads it.
                _selectedItem_Group = value;
                OnPropertyChanged(nameof(SelectedItem_Group));
            }
        }

        /// <summary>
        /// Ruft den ausgewählten Datensatz (zum einfärben in der Listview) ab
        /// </summary>
        private Element _selectedItem_TextModule;
        public Element SelectedItem_TextModule
        {
            get { return _selectedItem_TextModule; }
            set
            {
                _selectedItem_TextModule = value;
                OnPropertyChanged(nameof(SelectedItem_TextModule));
            }
        }

        /// <summary>
        /// Ruft die Gruppen-Info des/der ausgewählten Datensatzes/Datensätze ab
        /// </summary>
        public string Group
        {
            get
            {
                // Group, TextModlue and Text all read the same selection fields. After
                // InitializeReturnValues they all return an empty string.
                if (_selectedItem_Group != null)
                    return _selectedItem_Group.Gruppe;
                else
                    return string.Empty;
            }
        }
        #region Translation
        /// <summary>
        /// Ruft die übersetzte Beschriftung der Gruppen ab
        /// </summary>
        public string Label_Group { get; set; }

        /// <summary>
        /// Ruft die übersetzte Beschriftung der Textbausteine ab
        /// </summary>
        public string Label_TextModule { get; set; }

        /// <summary>
        /// Ruft die übersetzte Beschriftung des Textes ab
        /// </summary>
        public string Label_Text { get; set; }

        /// <summary>
        /// Ruft die übersetzte Beschriftung des Einfügen-Buttons ab
        /// </summary>
        public string Content_Insert { get; set; }

        /// <summary>
        /// Ruft die übersetzte Beschriftung des Beenden-Buttons ab
        /// </summary>
        public string Content_Exit { get; set; }
        #endregion Translation

        /// <summary>
        /// Ruft die Bezeichnung des ausgewählten Textbausteins ab
        /// </summary>
        public string TextModlue
        {
            get
            {
                if (_selectedItem_TextModule != null)
                {
                    return _selectedItem_TextModule.Bezeichnung;
                }

                return string.Empty;
            }
        }

        /// <summary>
        /// Ruft den Text des ausgewählten Datensatzes ab
        /// </summary>
        public string Text
        {
            get
            {
                if (_selectedItem_TextModule != null)
                {
                    return _selectedItem_TextModule.Text;
                }
                return string.Empty;
            }
        }

        /// <summary>
        /// Ruft den Text des ausgewählten Datensatzes (in Klartext) ab
        /// </summary>
        public string PlainText
        {
            get
            {
                // Throws if the view model was built with the parameterless constructor, because
                // _businessLogic is then null.
                return _businessLogic.RemoveHTMLTags(Text);
            }
        }

        /// <summary>
        /// Prüft, ob ein Textbaustein mit Text ausgewählt wurde
        /// </summary>
        public bool IsSelected
        {
            get
            {
                // A selected snippet whose text is empty counts as not selected.
                return Text.Length > 0;
            }
        }

        /// <summary>
        /// Prüft den FC-Code (False - nur Text, True - HTML und Text)
        /// </summary>
        public bool IsFeatureCodeValid
        {
            get
            {
                // This asks the database licence on every read and does not cache the answer.
                return OrgDb.get_LicenseHasFeature(featureCode);
            }
        }
        #endregion Eigenschaften

        #region private Membervariablen
        private const string tableNameMaster = "OSTBS_TextbausteinGruppe";
        private const string tableNameDetail = "OSTBS_Textbaustein";
        private const string featureCode = "OSWT";
        private BusinessLogic _businessLogic = null;
        #endregion private Membervariablen

        #region Methoden
        /// <summary>
        /// Methode, um die Return-Werte zu löschen
        /// </summary>
        public void InitializeReturnValues()
        {
            // Only the fields are cleared and no change is raised, so the ListViews keep their
            // visible selection. This is used on exit so that callers read empty results.
            _selectedItem_Group = null;
            _selectedItem_TextModule = null;
        }
        #endregion Methoden
    }
}
