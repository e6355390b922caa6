using System;
using System.Windows;

namespace braraVio.CRM.OneNote
{
    /// <summary>
    /// Diese Klasse stellt das Fenster zur Auswahl an Parametern zur Erzeugung einer Anschriftenkarte bereit. Die Sicht enthält auch
    /// das Feld, in dem die OneNote-Seiten-ID der Anschriftenkarte gespeichert werden soll. Für alle Steuerelemente wird im zugeordneten
    /// XAML-Dokument das Binding konfiguriert. Ggf. sind verschiedene Ereignisse für die Ereignisbehandlung vorgesehen. Sie werden mittels 
    /// den Schaltflächen des Fensters von WPF ausgelöst.
    /// </summary>
    public partial class RecordCardOptionsWindow : Window
    {
        #region private Felder

        /// <summary>
        /// Dieses enthält die Optionen für eine Anschriftenkarte.
        /// </summary>
        private RecordCardOptions _rcOptions;

        #endregion

        #region öffentliche Ereignisse

        /// <summary>
        /// Dieses Ereignis wird ausgelöst, wenn die aktuell in OneNote geöffnete Abschnitt-ID zur Bearbeitung angefordert wird.
        /// </summary>
        public event EventHandler<EventArgs> GetOneNoteSection;

        /// <summary>
        /// Dieses Ereignis wird ausgelöst, wenn die Erzeugung der Anschriftenkarte zu starten ist.
        /// </summary>
        public event EventHandler<EventArgs> Proceed;

        #endregion

        #region Konstruktor

        /// <summary>
        /// Dieser Konstruktor initialisiert eine neue Sicht.
        /// </summary>
        /// <param name="rcOptions">Die Optionen für die zu erzeugende Anschriftenkarte.</param>
        public RecordCardOptionsWindow(RecordCardOptions rcOptions)
        {
            // When construction fails, the error is shown and the dialog closes, so callers should
            // not count on a usable window.
            try
            {
                InitializeComponent();
                // CurrentAddress is written into the text block once and not bound, so later
                // changes to the options do not show in the dialog.
                _rcOptions = rcOptions;

                // Die Anzeige für den Ort und der Adresszeile aus der Postanschraift wird geschrieben.
                textCurrentAddress.Text = _rcOptions.CurrentAddress;

                // Das Binding wird für die Sicht gesetzt.
                DataContext = _rcOptions;
            }
            catch (Exception exception)
            {
                ErrorWindow.ShowErrorWindow(exception, GetWindow(this));
                Close();
            }
        }

        #endregion

        #region Ereignisbehandlung

        /// <summary>
        /// Diese Methode übergibt zunächst falls nötig, die aktuell in OneNote geöffnete Abschnitt-ID an diese Sicht und löst 
        /// anschließend, falls registriert, das Ereignis zur Erzeugung der Anschriftenkarte aus.
        /// </summary>
        /// <param name="sender">Das Button-Steuerelement, das zur Ereignisauslösung geführt hat.</param>
        /// <param name="e">Die Ereignis-Argumente, die dieser Methode übergeben werden.</param>
        private void buttonOK_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Es fehlt die aktuell in OneNote geöffnete Abschnitt-Id in der Sicht.
                // Die ID wird angefordert und der Sicht übergeben.
                if (string.IsNullOrEmpty(_rcOptions.CurrentOneNoteSection) && GetOneNoteSection != null)
                {
                    // Only an empty section is filled in before proceeding, so a section chosen by
                    // hand is kept.
                    GetOneNoteSection(this, EventArgs.Empty);
                }

                // Das Proceed-Ereignis wird ausgelöst.
                if (Proceed != null)
                {
                    // UpdateLayout runs before the possibly lengthy Proceed handler, so the
                    // current State text is laid out before the card is built.
                    textState.UpdateLayout();
                    Proceed(this, EventArgs.Empty);
                }
            }
            catch (Exception exception)
            {
                // An error while building the card closes the options dialog.
                ErrorWindow.ShowErrorWindow(exception, GetWindow(this));
                Close();
            }
        }

        /// <summary>
        /// Diese Methode blendet das Fenster aus.
        /// </summary>
        /// <param name="sender">Das Button-Steuerelement, das zur Ereignisauslösung geführt hat.</param>
        /// <param name="e">Die Ereignis-Argumente, die dieser Methode übergeben werden.</param>
        private void buttonCancel_Click(object sender, RoutedEventArgs e)
        {
            // Die Sicht wird ausgeblendet.
            Visibility = Visibility.Hidden;
        }

        /// <summary>
        /// Diese Methode löst das Ereignis aus, wenn die aktuelle in OneNote geöffnete Abschnitt-ID benötigt wird.
        /// </summary>
        /// <param name="sender">Das Button-Steuerelement, das zur Ereignisauslösung geführt hat.</param>
        /// <param name="e">Die Ereignis-Argumente, die dieser Methode übergeben werden.</param>
        private void buttonGetOneNoteSection_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Das GetOneNoteSection-Ereignis wird ausgelöst.
                if (GetOneNoteSection != null)
                {
                    // This overwrites any section already shown, whenever the button is pressed.
                    GetOneNoteSection(this, EventArgs.Empty);
                }
            }
            catch (Exception exception)
            {
                ErrorWindow.ShowErrorWindow(exception, GetWindow(this));
                Close();
            }
        }

        #endregion
    }
}
