using System.Windows;
using System.Windows.Controls;

namespace braraVio.CRM.AttributeFilterWizard.UI.Windows
{
    /// <summary>
    /// Interaction logic for HelpWindow.xaml
    /// </summary>
    public partial class HelpWindow : Window
    {
        #region Constructors

        /// <summary>
        /// Konstruktor der Klasse
        /// </summary>
        public HelpWindow()
        {
            // The close button's handler is attached in XAML through its Click attribute, so
            // nothing is wired here.
            this.InitializeComponent();
        }

        #endregion Constructors

        /// <summary>
        /// Schliesst das Hilfefenster
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnClose_Click(object sender, RoutedEventArgs e)
        {
            // Closes the help window whether it was opened with Show or ShowDialog.
            this.Close();
        }
    }
}
