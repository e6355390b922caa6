/*
 * Binds the scanner settings window to the shared view model and keeps its controls consistent
 * with one another. Loaded sets the data context and runs every consistency check once under the
 * loadingSettings flag. After that, the Checked, Unchecked and SelectionChanged handlers rerun the
 * same checks. The output format decides the page option and the PDF checkboxes, the page option
 * decides the page range box, and the show-scanner-UI and preferences checkboxes lock each other
 * out. Settings are saved only through OK, and only once a scanner source is selected.
 */
using ImageComponents.WPF.ImgScan;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Text.RegularExpressions;

using ImageComponents.WPF.ImgEdit;


namespace braraVio.DMS_DirectScanWPF.Dialogs
{
    /// <summary>
    /// Interaktionslogik für ScannerSettingsDialog.xaml
    /// </summary>
    public partial class ScannerSettingsDialog : Window
    {

        private ViewModel viewModel;

        /// <summary>
        /// This is true only while the Loaded handler runs. The page option and page range checks
        /// read it to keep the saved values instead of resetting them to their defaults.
        /// </summary>
        private bool loadingSettings;

        /// <summary>
        /// The helper methods test their controls for null, so they can be reached before every
        /// named control exists.
        /// </summary>
        public ScannerSettingsDialog(ViewModel viewModel)
        {
            this.viewModel = viewModel;
            Closing += ClosingWindow;
            Loaded += ScannerSettingsDialog_Loaded;
            InitializeComponent();
        }

        private void ScannerSettingsDialog_Loaded(object sender, RoutedEventArgs e)
        {
            loadingSettings = true;
            // The checks below read bound control values, so the data context is set before they
            // run.
            this.DataContext = viewModel;
            CheckForDriverTypeAndDisableTabItem();
            // Of the two interlocked checkboxes, this one runs first, so the saved show-scanner-UI
            // state decides both. If that box is checked, the preferences box is cleared and
            // disabled, and the next call leaves the show box checked.
            EnableDisableUseWIATWAINPreferencesChkBox();
            EnableDisableShowScanUIChkBox();
            CheckForDefault();
            CheckPageOptionsComboBox();
            CheckPDFCheckboxes();
            CheckPageRangeTxtBox();
            loadingSettings = false;
        }

        private void ClosingWindow(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Save persists Properties.Settings.Default. Without a selected source the dialog stays
        /// open and shows an error instead.
        /// </summary>
        private void Ok_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            if (this.ScanSrcsComboBox.SelectedItem != null)
            {
                Properties.Settings.Default.Save();
                Close();
            }
            else
            {
                MessageBox.Show("Bitte wählen Sie eine Scanner Quelle aus.", "Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
            }
        }

        /// <summary>
        /// Closes the dialog without calling Save.
        /// </summary>
        private void Abbrechen_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            Close();
        }

        private void RefreshScannerSources_Click(object sender, RoutedEventArgs e)
        {
            viewModel.GetCurrentScannerSources();
        }

        /// <summary>
        /// The pattern matches any run of non-digit characters, and marking the event handled drops
        /// that input. So typing "7" goes through, while "a" or "-" is rejected.
        /// </summary>
        private void NumberValidationTextBox(object sender, TextCompositionEventArgs e)
        {
            Regex regex = new Regex("[^0-9]+");
            e.Handled = regex.IsMatch(e.Text);
        }

        /// <summary>
        /// Selecting a capability tab asks the view model to refresh that driver's device settings
        /// before the user edits them.
        /// </summary>
        private void TWAINCapTabItem_Selected(object sender, RoutedEventArgs e)
        {
            viewModel.UpdateDeviceTWAINSettings();
        }


        private void WIACapTabItem_Selected(object sender, RoutedEventArgs e)
        {
            viewModel.UpdateDeviceWIASettings();
        }

        /// <summary>
        /// Acts only when the selection differs from the scanner's current driver type, so
        /// re-setting the same value does not reload the source list. A real change reloads the
        /// sources for the new driver and updates the tabs.
        /// </summary>
        private void DriverTypeComboBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (viewModel.ICImgScan.DeviceDriverType != (ICDeviceDriverType)DriverTypeComboBox.SelectedItem)
            {
                viewModel.ICImgScan.DeviceDriverType = (ICDeviceDriverType)DriverTypeComboBox.SelectedItem;
                viewModel.GetCurrentScannerSources();
                CheckForDriverTypeAndDisableTabItem();
            }
        }

        /// <summary>
        /// With preferences on, exactly one capability tab is enabled: TWAIN for the TWAIN driver
        /// type and WIA for any other type. With preferences off, both tabs are disabled.
        /// </summary>
        internal void CheckForDriverTypeAndDisableTabItem()
        {
            if (WIACapTabItem != null && TWAINCapTabItem != null)
            {
                if (UsePrefChkBox.IsChecked == true)
                {
                    if (viewModel.ICImgScan.DeviceDriverType == ICDeviceDriverType.TWAIN)
                    {
                        WIACapTabItem.IsEnabled = false;
                        TWAINCapTabItem.IsEnabled = true;
                    }
                    else
                    {
                        TWAINCapTabItem.IsEnabled = false;
                        WIACapTabItem.IsEnabled = true;
                    }
                }
                else
                {
                    WIACapTabItem.IsEnabled = false;
                    TWAINCapTabItem.IsEnabled = false;
                }
            }
        }

        /// <summary>
        /// A null selection leaves the active source name unchanged.
        /// </summary>
        private void ScanSrcsComboBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (ScanSrcsComboBox.SelectedItem != null)
            {
                viewModel.ICImgScan.ActiveSourceName = this.ScanSrcsComboBox.SelectedItem.ToString();
            }
        }

        private void UsePrefChkBox_Checked(object sender, RoutedEventArgs e)
        {
            EnableDisableShowScanUIChkBox();
            CheckForDriverTypeAndDisableTabItem();
        }

        private void UsePrefChkBox_Unchecked(object sender, RoutedEventArgs e)
        {
            EnableDisableShowScanUIChkBox();
            CheckForDriverTypeAndDisableTabItem();
        }

        private void ShowScanUIChkBox_Checked(object sender, RoutedEventArgs e)
        {
            EnableDisableUseWIATWAINPreferencesChkBox();
        }

        private void ShowScanUIChkBox_Unchecked(object sender, RoutedEventArgs e)
        {
            EnableDisableUseWIATWAINPreferencesChkBox();
        }

        /// <summary>
        /// Showing the scanner's own UI clears and disables the preferences box; hiding it checks
        /// and enables that box. Changing IsChecked raises the other box's handler, which calls
        /// EnableDisableShowScanUIChkBox. The chain stops once a value is set to what it already
        /// holds, because WPF raises no Checked or Unchecked event then.
        /// </summary>
        private void EnableDisableUseWIATWAINPreferencesChkBox()
        {
            if (UsePrefChkBox != null)
            {
                if (ShowScanUIChkBox.IsChecked == true)
                {
                    UsePrefChkBox.IsChecked = false;
                    UsePrefChkBox.IsEnabled = false;
                }
                else
                {
                    UsePrefChkBox.IsChecked = true;
                    UsePrefChkBox.IsEnabled = true;
                }
            }
        }

        /// <summary>
        /// Applies the same rule from the preferences side: preferences on clears and disables the
        /// show-UI box, and preferences off checks and enables it.
        /// </summary>
        private void EnableDisableShowScanUIChkBox()
        {
            if (ShowScanUIChkBox != null)
            {
                if (UsePrefChkBox.IsChecked == true)
                {
                    ShowScanUIChkBox.IsChecked = false;
                    ShowScanUIChkBox.IsEnabled = false;
                }
                else
                {
                    ShowScanUIChkBox.IsChecked = true;
                    ShowScanUIChkBox.IsEnabled = true;
                }
            }
        }

        private void OutputFormatCombobox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            CheckForDefault();
            CheckPageOptionsComboBox();
            CheckPDFCheckboxes();
        }

        /// <summary>
        /// A "DEFAULT" format, matched in any letter case, is replaced by TIFF. Assigning
        /// SelectedItem raises OutputFormatCombobox_SelectionChanged again, so the page option and
        /// PDF checks also run for TIFF.
        /// </summary>
        private void CheckForDefault()
        {
            if (OutputFormatCombobox != null)
            {
                string lighter = OutputFormatCombobox.SelectedItem.ToString().ToUpper();

                if (lighter == "DEFAULT")
                {
                    OutputFormatCombobox.SelectedItem = ImageComponents.WPF.ImgScan.ICImageOutputFormat.TIFF;
                }
            }
        }

        /// <summary>
        /// Only PDF and TIFF can hold several pages; every other format is forced to all pages and
        /// locked. Changing the format resets the page option to its default; while the dialog
        /// loads, the saved option is kept.
        /// </summary>
        private void CheckPageOptionsComboBox()
        {
            if (PageOptionsCombobox != null)
            {
                // The format name is upper-cased before the comparison, so "Pdf" or "Tiff" also
                // count as multi-page formats.
                string lighter = OutputFormatCombobox.SelectedItem.ToString().ToUpper();

                if (lighter != "PDF" && lighter != "TIFF")
                {
                    // When the value changes, this assignment raises
                    // PageOptionsCombobox_SelectionChanged, which resets the page range to "1" and
                    // disables it.
                    PageOptionsCombobox.SelectedItem = ICImageSavePageOptions.AllPages;
                    PageOptionsCombobox.IsEnabled = false;
                }
                else
                {
                    PageOptionsCombobox.IsEnabled = true;
                    if (!loadingSettings)
                    {
                        PageOptionsCombobox.SelectedItem = ICImageSavePageOptions.Default;
                    }
                }
            }
        }

        /// <summary>
        /// The searchable-PDF and PDF/A checkboxes are enabled only for the PDF format and only
        /// when OrgApplication.Database["OSDDSOCR"] is true. In every other case both are cleared
        /// and disabled.
        /// </summary>
        private void CheckPDFCheckboxes()
        {
            if (OutputFormatCombobox != null && cbSearchablePDF != null && cbSaveAsPDFA != null)
            {
                string lighter = OutputFormatCombobox.SelectedItem.ToString();

                // Unlike the page option check, this comparison is case-sensitive, so the name
                // must be exactly "PDF".
                if (OutputFormatCombobox.SelectedItem.ToString() == "PDF")
                {
                    if (viewModel.OrgApplication.Database["OSDDSOCR"])
                    {
                        // Enabling the checkboxes keeps each box's current checked state.
                        this.cbSearchablePDF.IsEnabled = true;
                        this.cbSaveAsPDFA.IsEnabled = true;
                        this.cbSearchablePDF.ToolTip = "OSDDOCR Featurecode aktiv.";
                        this.cbSaveAsPDFA.ToolTip = "OSDDOCR Featurecode aktiv.";
                    }
                    else
                    {
                        this.cbSearchablePDF.IsEnabled = false;
                        this.cbSearchablePDF.IsChecked = false;
                        this.cbSearchablePDF.ToolTip = "OSDDOCR Featurecode in der Lizenz erforderlich.";
                        this.cbSaveAsPDFA.IsEnabled = false;
                        this.cbSaveAsPDFA.IsChecked = false;
                        this.cbSaveAsPDFA.ToolTip = "OSDDOCR Featurecode in der Lizenz erforderlich.";
                    }
                }
                else
                {
                    this.cbSearchablePDF.IsEnabled = false;
                    this.cbSearchablePDF.IsChecked = false;
                    this.cbSaveAsPDFA.IsEnabled = false;
                    this.cbSaveAsPDFA.IsChecked = false;
                }
            }
        }

        private void OCRLanguageSelCmbBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // The warning appears only once the combo box is loaded, so selection changes raised
            // before that show nothing.
            if (OCRLanguageSelCmbBox.IsLoaded)
            {
                MessageBox.Show("Beachten Sie das die OCR Sprachdateien (Cube,Tesseract) für die neu eingestellte Sprache zwingend im Ordner 'OCRLanguages' im OSSCN Addon Verzeichnis vorhanden sein müssen. Installieren Sie diese gegebenenfalls nach.", "Achtung", MessageBoxButton.OK, MessageBoxImage.Warning);
            }
        }

        /// <summary>
        /// A new page option reruns the page range check.
        /// </summary>
        private void PageOptionsCombobox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            CheckPageRangeTxtBox();
        }

        /// <summary>
        /// The page range is editable only for the Range option, and any change of page option
        /// resets it to page 1; while the dialog loads, a saved range is kept.
        /// </summary>
        private void CheckPageRangeTxtBox()
        {
            if (PageOptionsCombobox != null && PageRangeTxtBox != null)
            {
                // The option name must equal "Range" exactly, including letter case.
                string lighter = PageOptionsCombobox.SelectedItem.ToString();

                if (lighter != "Range")
                {
                    PageRangeTxtBox.Text = "1";
                    PageRangeTxtBox.IsEnabled = false;
                }
                else
                {
                    if (!loadingSettings)
                    {
                        PageRangeTxtBox.Text = "1";
                    }
                    PageRangeTxtBox.IsEnabled = true;
                }
            }
        }
    }
}
