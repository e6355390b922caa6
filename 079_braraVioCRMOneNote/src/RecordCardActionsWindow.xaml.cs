using System;
using System.Windows;

namespace braraVio.CRM.OneNote
{
    /// <summary>
    /// Diese Klasse stellt das Fenster mit den Buttons zum Anzeigen, Aktualisieren und Neuanlegen einer Anschriftenkarte bereit. 
    /// Für alle Steuerelemente wird im zugeordneten XAML-Dokument das Binding konfiguriert. Ggf. sind verschiedene Ereignisse für 
    /// die Ereignisbehandlung vorgesehen. Sie werden mittels den Schaltflächen des Fensters von WPF ausgelöst.
    /// </summary>
    public partial class RecordCardActionsWindow : Window
    {
        #region öffentliche Ereignisse

        /// <summary>
        /// Dieses Ereignis wird ausgelöst, wenn die Anschriftenkarte in OneNote anzuzeigen ist.
        /// </summary>
        public event EventHandler<EventArgs> ShowCurrentRecordCard;

        /// <summary>
        /// Dieses Ereignis wird ausgelöst, wenn die Anschriftenkarte in der CRM-DB zu aktualisieren ist.
        /// </summary>
        public event EventHandler<EventArgs> UpdateCurrentRecordCard;

        /// <summary>
        /// Dieses Ereignis wird ausgelöst, wenn die Anschriftenkarte in OneNote zur aktuellen Anschrift neu anzulegen ist.
        /// </summary>
        public event EventHandler<EventArgs> CreateNewRecordCard;

        /// <summary>
        /// Dieses Ereignis wird ausgelöst, wenn die Anschriftenkarten-Aktionen nicht mehr benötigt werden.
        /// </summary>
        public event EventHandler<EventArgs> Cancel;

        #endregion

        #region Konstruktor

        /// <summary>
        /// Dieser Konstruktor initialisiert eine neue Sicht.
        /// </summary>
        public RecordCardActionsWindow()
        {
            // Unlike the option dialogs, this constructor has no try block, so a failure in
            // InitializeComponent reaches the caller.
            InitializeComponent();
        }

        #endregion

        #region Ereignisbehandlung

        /// <summary>
        /// Diese Methode löst das ShowCurrentRecordCard-Ereignis aus.
        /// </summary>
        /// <param name="sender">Der Button, dessen Click-Ereignis ausgelöst wurde.</param>
        /// <param name="e">Die ggf. zu übergebenden Ereignis-Argumente.</param>
        private void btnShowCurrentRecordCard_Click(object sender, RoutedEventArgs e)
        {
            // Das ShowCurrentRecordCard-Ereignis wird ausgelöst.
            try
            {
                // Each button only raises its event; the window stays open, and the handler
                // decides whether to close or hide it.
                if (ShowCurrentRecordCard != null)
                {
                    ShowCurrentRecordCard(this, EventArgs.Empty);
                }
            }
            catch (Exception exception)
            {
                // After an error the window is closed, and through Window_Closed this also raises
                // Cancel.
                ErrorWindow.ShowErrorWindow(exception, GetWindow(this));
                Close();
            }
        }

        /// <summary>
        /// Diese Methode löst das UpdateCurrentRecordCard-Ereignis aus.
        /// </summary>
        /// <param name="sender">Der Button, dessen Click-Ereignis ausgelöst wurde.</param>
        /// <param name="e">Die ggf. zu übergebenden Ereignis-Argumente.</param>
        private void btnUpdateCurrentRecordCard_Click(object sender, RoutedEventArgs e)
        {
            // Das UpdateCurrentRecordCard-Ereignis wird ausgelöst.
            try
            {
                if (UpdateCurrentRecordCard != null)
                {
                    // Updating the card is left entirely to the subscriber; nothing happens here
                    // when no handler is registered.
                    UpdateCurrentRecordCard(this, EventArgs.Empty);
                }
            }
            catch (Exception exception)
            {
                ErrorWindow.ShowErrorWindow(exception, GetWindow(this));
                Close();
            }
        }

        /// <summary>
        /// Diese Methode löst das CreateNewRecordCard-Ereignis aus.
        /// </summary>
        /// <param name="sender">Der Button, dessen Click-Ereignis ausgelöst wurde.</param>
        /// <param name="e">Die ggf. zu übergebenden Ereignis-Argumente.</param>
        private void btnCreateNewRecordCard_Click(object sender, RoutedEventArgs e)
        {
            // Das CreateNewRecordCard-Ereignis wird ausgelöst.
            try
            {
                if (CreateNewRecordCard != null)
                {
                    CreateNewRecordCard(this, EventArgs.Empty);
                }
            }
            catch (Exception exception)
            {
                // A failed creation closes the window; the Closed handler then reports Cancel to
                // the caller.
                ErrorWindow.ShowErrorWindow(exception, GetWindow(this));
                Close();
            }
        }

        /// <summary>
        /// Diese Methode löst das Cancel-Ereignis aus.
        /// </summary>
        /// <param name="sender">Der Button, dessen Click-Ereignis ausgelöst wurde.</param>
        /// <param name="e">Die ggf. zu übergebenden Ereignis-Argumente.</param>
        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            // Das Cancel-Ereignis wird ausgelöst.
            try
            {
                // The Cancel button and closing the window both come here, so subscribers get
                // Cancel on every close and must not assume the user pressed the button.
                if (Cancel != null)
                {
                    Cancel(this, EventArgs.Empty);
                }
            }
            catch (Exception exception)
            {
                // Calling Close here while the window is already closing, when reached from
                // Window_Closed, depends on WPF ignoring a repeated close.
                ErrorWindow.ShowErrorWindow(exception, GetWindow(this));
                Close();
            }
        }

        /// <summary>
        /// Diese Methode simuliert das Auslösen des Click-Ereignisses des Cancel-Buttons.
        /// </summary>
        /// <param name="sender">Der Auslöser für das Ereignis.</param>
        /// <param name="e">Die Ereignis-Argumente.</param>
        private void Window_Closed(object sender, EventArgs e)
        {
            // Because the event arguments are null, btnCancel_Click must not use its
            // RoutedEventArgs.
            btnCancel_Click(sender, null);
        }
        #endregion
    }
}
