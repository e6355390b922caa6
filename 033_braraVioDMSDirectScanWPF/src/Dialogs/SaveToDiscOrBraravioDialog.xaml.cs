using braraVio.DMS_DirectScanWPF.Enums;
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using ImageComponents.WPF.ImgEdit;

namespace braraVio.DMS_DirectScanWPF.Dialogs
{
    /// <summary>
    ///   Interaktionslogik für SaveToDiscOrBraravioDialog.xaml
    /// </summary>
    public partial class SaveToDiscOrBraravioDialog : Window
    {
        private ViewModel viewModel;
        private string dialogTitle;

        #region Constructors

        /// <summary>
        /// Sets up the save dialog; the view model result defaults to Abbrechen, so closing by any
        /// path other than OK reports a cancel.
        /// </summary>
        public SaveToDiscOrBraravioDialog(ViewModel viewModel, string dialogTitle)
        {
            // Initialize the XAML dialog
            InitializeComponent();

            this.viewModel = viewModel;
            this.dialogTitle = dialogTitle;

            // Set the dialog title
            this.Title = dialogTitle;

            /* Add an event handler for the dialog's Closing Event */
            Closing += ClosingWindow;

            /* Setup an event handler for the Loaded event */
            OutputFormatCombobox.SelectionChanged += OutputFormatCombobox_SelectionChanged;
            this.Loaded += SaveToBraravioDialog_Loaded;

            //Set DialogResult to default
            this.viewModel.SaveToDiscOrBraravioDialogResult = DialogButtonResultEnum.Abbrechen;


            // These run after InitializeComponent because they read and set the named controls.
            // The XAML SelectedIndex="0" gives both combo boxes a non-null SelectedItem here.
            CheckPageOptionsComboBox();
            // Sets the two PDF checkboxes for the format shown at startup.
            CheckPDFCheckboxes();
            // Must follow CheckPageOptionsComboBox, which may have just switched the page option
            // to Range. The page-option SelectionChanged handler is not attached yet, so the
            // textbox is not updated unless this is called directly.
            CheckPageRangeTextbox();
        }

        /// <summary>
        /// The data context is assigned only once the window has loaded, so bindings to the view
        /// model resolve from this point on.
        /// </summary>
        private void SaveToBraravioDialog_Loaded(object sender, RoutedEventArgs e)
        {
            this.DataContext = viewModel;
            // Attached here rather than in the constructor, so the page-option changes made during
            // construction do not run the handler.
            PageOptionsCombobox.SelectionChanged += PageOptionsCombobox_SelectionChanged1;
        }

        private void PageOptionsCombobox_SelectionChanged1(object sender, SelectionChangedEventArgs e)
        {
            CheckPageRangeTextbox();
        }

        #endregion Constructors

        #region Methods
        /// <summary>
        /// Resets the range text to "1" on every call, whichever option is chosen. The textbox is
        /// editable only when the option is Range.
        /// </summary>
        private void CheckPageRangeTextbox()
        {
            string selectedOption = PageOptionsCombobox.SelectedItem.ToString();
            if (selectedOption != "Range")
            {
                PageRangeTextbox.Text = "1";
                PageRangeTextbox.IsEnabled = false;
            }
            else
            {
                PageRangeTextbox.Text = "1";
                PageRangeTextbox.IsEnabled = true;
            }
        }

        /// <summary>
        ///   Handle the SelectionChanged event for the OutputComboBox.
        /// </summary>
        /// <param name="sender"> The object where the event handler is attached. </param>
        /// <param name="e"> The event data. </param>
        private void OutputFormatCombobox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Order matters. CheckForDefault may replace the selection, which raises this event
            // again with Tiff. The later checks then act on the final format.
            CheckForDefault();
            CheckPageOptionsComboBox();
            CheckPDFCheckboxes();
        }

        /// <summary>
        /// A "Default" entry is never left selected: it is swapped for Tiff. Setting SelectedItem
        /// re-enters OutputFormatCombobox_SelectionChanged.
        /// </summary>
        private void CheckForDefault()
        {
            string selectedOption = OutputFormatCombobox.SelectedItem.ToString().ToUpper();
            if (selectedOption == "DEFAULT")
            {
                OutputFormatCombobox.SelectedItem = ICImageOutputFormat.Tiff;
            }
        }


        /// <summary>
        /// Only PDF and TIFF can hold several pages. Other formats are forced to All and the page
        /// options are locked. PDF and TIFF start at Range.
        /// </summary>
        private void CheckPageOptionsComboBox()
        {
            string selectedOption = OutputFormatCombobox.SelectedItem.ToString().ToUpper();

            if (selectedOption != "PDF" && selectedOption != "TIFF")
            {
                PageOptionsCombobox.SelectedItem = ICImageSavePageOptions.All;
                PageOptionsCombobox.IsEnabled = false;
            }
            else
            {
                PageOptionsCombobox.IsEnabled = true;
                PageOptionsCombobox.SelectedItem = ICImageSavePageOptions.Range;
            }
        }

        /// <summary>
        /// The comparison is case-sensitive against the enum name "PDF". With any other format,
        /// both checkboxes are disabled and unchecked.
        /// </summary>
        private void CheckPDFCheckboxes()
        {
            string selectedOption = OutputFormatCombobox.SelectedItem.ToString();
            if (OutputFormatCombobox.SelectedItem.ToString() == "PDF")
            {
                // The OSDDSOCR database flag controls whether searchable PDF and PDF/A can be
                // chosen. Without it, both checkboxes are also cleared, so no unlicensed choice
                // remains checked.
                if (viewModel.OrgApplication.Database["OSDDSOCR"])
                {
                    cbSearchablePDF.IsEnabled = true;
                    cbSaveAsPDFA.IsEnabled = true;

                    cbSearchablePDF.ToolTip = "OSDDOCR Featurecode aktiv.";
                    cbSaveAsPDFA.ToolTip = "OSDDOCR Featurecode aktiv.";
                }
                else
                {
                    cbSearchablePDF.IsEnabled = false;
                    cbSearchablePDF.IsChecked = false;

                    cbSaveAsPDFA.IsEnabled = false;
                    cbSaveAsPDFA.IsChecked = false;

                    cbSearchablePDF.ToolTip = "OSDDOCR Featurecode in der Lizenz erforderlich.";
                    cbSaveAsPDFA.ToolTip = "OSDDOCR Featurecode in der Lizenz erforderlich.";
                }
            }
            else
            {
                cbSearchablePDF.IsEnabled = false;
                cbSearchablePDF.IsChecked = false;

                cbSaveAsPDFA.IsEnabled = false;
                cbSaveAsPDFA.IsChecked = false;
            }
        }

        /// <summary>
        ///   Handle the dialog's Closing event.
        /// </summary>
        /// <param name="sender"> The object where the event handler is attached. </param>
        /// <param name="e"> The event data. </param>
        private void ClosingWindow(object sender, System.EventArgs e)
        {
        }

        private void Window_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
        }

        /// <summary>
        ///   Handle the Ok button's Click event.
        /// </summary>
        /// <param name="sender"> The object where the event handler is attached. </param>
        /// <param name="e"> The event data. </param>
        private void Ok_Click(object sender, RoutedEventArgs e)
        {
            string selectedOption = OutputFormatCombobox.SelectedItem.ToString().ToUpper();

            // The warning appears only for a non-multipage format when the document has more than
            // one page. A single-page document skips it.
            if (selectedOption != "PDF" && selectedOption != "TIFF" && viewModel.ICImgEdit.PageCount > 1)
            {
                MessageBoxResult result = MessageBox.Show("Das ausgewählte Ausgabeformat (" + selectedOption + ") " +
                        "ist kein Multi-Page Format," +
                        "es kann so nur eine Seite Ihres Dokumentes gespeichert werden. " +
                        "Wählen Sie PDF oder TIFF als Ausgabeformat, um mehrseitige Dokumente zu speichern.\n" +
                        "Möchten Sie den Vorgang fortsetzen?",
                        "Warnung", MessageBoxButton.OKCancel, MessageBoxImage.Exclamation);
                if (result == MessageBoxResult.Cancel)
                {
                    return;
                }
            }

            // Accepts comma-separated page numbers or ranges, with no leading zeros or spaces. For
            // example, "1,3-5" matches, while "0", "3-" and "1, 2" do not.
            Regex rg = new Regex(@"^([1-9][0-9]*(-[1-9][0-9]*)?)(,[1-9][0-9]*(-[1-9][0-9]*)?)*$");
            List<int> list = viewModel.GetPageRange(PageRangeTextbox.Text, this.viewModel.ICImgEdit.PageCount);
            // Both checks must pass: the text must match the pattern, and GetPageRange must return
            // a non-empty list for the current PageCount. A null or empty list counts as invalid.
            if (rg.IsMatch(PageRangeTextbox.Text) && list != null && list.Count != 0)
            {
                Properties.Settings.Default.Save();
                this.viewModel.SaveToDiscOrBraravioDialogResult = DialogButtonResultEnum.OK;
                Close();
            }
            else
            {
                // On invalid input the dialog stays open and the range text is reset to "1".
                MessageBox.Show(@"Die Eingabe in der Seitenauswahl entspricht nicht dem erforderlichen Format (z.B 1,2,3,4-6) oder enthält nichtexistente Seiten.", "Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
                PageRangeTextbox.Text = "1";
                Properties.Settings.Default.Save();
            }
        }

        /// <summary>
        ///   Handle the Cancel button's Click event.
        /// </summary>
        /// <param name="sender"> The object where the event handler is attached. </param>
        /// <param name="e"> The event data. </param>
        private void Abbrechen_Click(object sender, RoutedEventArgs e)
        {
            //Cancel button clicked - abort button
            viewModel.SaveToDiscOrBraravioDialogResult = DialogButtonResultEnum.Abbrechen;
            Close();
        }

        private void RefreshScannerSources_Click(object sender, RoutedEventArgs e)
        {
            viewModel.GetCurrentScannerSources();
        }

        /// <summary>
        ///   Handle the PreviewTextInput event of a numeric textbox.
        /// </summary>
        /// <param name="sender"> The object where the event handler is attached. </param>
        /// <param name="e"> The event data. </param>
        /// <remarks>
        ///   This method is used to accept only number in the textbox.
        /// </remarks>
        private void NumberValidationTextBox(object sender, TextCompositionEventArgs e)
        {
            // Any character other than 0-9 in the typed text marks the event handled, which blocks
            // the input. For example, "7" passes and "a" or "-" is rejected.
            Regex regex = new Regex("[^0-9]+"); // to prevent entering special characters
            e.Handled = regex.IsMatch(e.Text);
        }

        private void PageRangeTextBox_PreviewTextInput(object sender, TextCompositionEventArgs e)
        {

        }

        private void PageRangeTextbox_LostFocus(object sender, RoutedEventArgs e)
        {

        }

        #endregion Methods
    }
}
