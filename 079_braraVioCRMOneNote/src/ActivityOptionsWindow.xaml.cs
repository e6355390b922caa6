using System;
using System.Windows;

namespace braraVio.CRM.OneNote
{
    /// <summary>
    /// Diese Klasse stellt das Fenster zur Bestätigung der Übergabe eines Vorgangs bereit. Für alle Steuerelemente wird
    /// im zugeordneten XAML-Dokument das Binding konfiguriert. Ggf. sind verschiedene Ereignisse für die Ereignisbehandlung
    /// vorgesehen. Sie werden mittels den Schaltflächen des Fensters von WPF ausgelöst.
    /// </summary>
    public partial class ActivityOptionsWindow : Window
    {
        #region private Felder

        /// <summary>
        /// Dieses enthält die Optionen für die Übergabe des Vorgangs im Mapping auf die CRM-DB.
        /// </summary>
        private ActivityOptions _activityOptions;

        #endregion

        #region öffentliche Ereignisse

        /// <summary>
        /// Dieses Ereignis wird ausgelöst, wenn die angeforderte ID des in OneNote geöffneten Abschnitts übergeben werden soll.
        /// </summary>
        public event EventHandler<EventArgs> GetOneNoteSection;

        /// <summary>
        /// Dieses Ereignis wird ausgelöst, wenn die Informationen zur Übergabe des Vorgangs an die CRM-DB geschickt werden sollen.
        /// </summary>
        public event EventHandler<EventArgs> Proceed;

        #endregion

        #region Konstruktor

        /// <summary>
        /// Dieser Konstruktor initialisiert eine neue Sicht und richtet das Binding auf die übergebene neue Sicht.
        /// </summary>
        /// <param name="activityOptions">Das Objekt, welches die Optionen für den Vorgang enthält.</param>
        public ActivityOptionsWindow(ActivityOptions activityOptions)
        {
            // Any failure while loading the XAML or binding is shown in the error window and the
            // dialog closes itself, so a caller may get back a window that is already closed.
            try
            {
                InitializeComponent();
                // The options object is kept as the DataContext, so the two-way bindings write the
                // chosen section and the NewPage switch straight into the caller's instance.
                _activityOptions = activityOptions;
                DataContext = _activityOptions;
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
        /// anschließend, falls registriert, das Ereignis zur Übergabe des Vorgangs aus.
        /// </summary>
        /// <param name="sender">Das Button-Steuerelement, das zur Ereignisauslösung geführt hat.</param>
        /// <param name="e">Die Ereignis-Argumente, die dieser Methode übergeben werden.</param>
        private void buttonOK_Click(object sender, RoutedEventArgs e)
        {
            // A failing handler does not leave the dialog open; the error is shown and the window
            // closes.
            try
            {
                // Es fehlt die aktuell in OneNote geöffnete Abschnitt-Id in der Sicht.
                // Die ID wird angefordert und der Sicht übergeben.
                if (string.IsNullOrEmpty(_activityOptions.CurrentOneNoteSection) && GetOneNoteSection != null)
                {
                    // The section is only requested when none is set yet, so a section taken over
                    // earlier is not replaced when OK is pressed.
                    GetOneNoteSection(this, EventArgs.Empty);
                }

                // Das Proceed-Ereignis wird ausgelöst.
                Proceed?.Invoke(this, EventArgs.Empty);
            }
            catch (Exception exception)
            {
                // Closing here ends the dialog even when only the Proceed handler failed.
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
            // Each press of this button raises the event again, so a section already in the text
            // box can be overwritten.
            try
            {
                // Das GetOneNoteSection-Ereignis wird ausgelöst.
                if (GetOneNoteSection != null)
                {
                    GetOneNoteSection(this, EventArgs.Empty);
                }
            }
            catch (Exception exception)
            {
                // An exception from the handler closes the dialog as well, not just this action.
                ErrorWindow.ShowErrorWindow(exception, GetWindow(this));
                Close();
            }
        }

        #endregion
    }
}
