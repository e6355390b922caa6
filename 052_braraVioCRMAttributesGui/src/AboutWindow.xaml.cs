/*
 * Shows an about dialog: the constructor builds a one-paragraph FlowDocument from the text that
 * InfoText assembles out of localized resource strings and the running assembly's product version,
 * then puts it into the reader control, while the close button just closes the window.
 */
using braraVio.CRM.Attributes.Gui.Resources.Localization;
using System.Diagnostics;
using System.Reflection;
using System.Text;
using System.Windows;
using System.Windows.Documents;
using System.Windows.Media;

namespace braraVio.CRM.Attributes.Gui
{
    /// <summary>
    /// Interaktionslogik für AboutWindow.xaml
    /// </summary>
    public partial class AboutWindow : Window
    {
        public AboutWindow()
        {
            InitializeComponent();
            // The close handler is attached in code, so it must come after InitializeComponent,
            // which creates btnClose.
            btnClose.Click += new RoutedEventHandler(btnClose_Click);
            var infoText = InfoText();
            // FlowDocument-Objekt erzeugen, Aufbau mit Paragraph-Objekten
            var par = new Paragraph();
            par.FontSize = 10;
            par.FontFamily = new FontFamily("Verdana");
            par.TextAlignment = TextAlignment.Left;
            par.Inlines.Add(infoText);
            var _fd = new FlowDocument();
            _fd.Blocks.Add(par);

            // FlowDocument auf Control setzen
            flowDocReader.Document = _fd;
        }


        private void btnClose_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }

        private string InfoText()
        {
            // ProductVersion is read from the version resource of the executing assembly's file on
            // disk, not from the assembly's version attributes.
            var assemblyInfo = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).ProductVersion;
            var text = new StringBuilder();
            text.Append(Strings.About_ProgramName);
            // The version is appended straight after the program name with no separator, so any
            // spacing has to come from the resource string.
            text.Append(assemblyInfo).AppendLine();
            text.Append(Strings.About_Copyright).AppendLine();
            text.AppendLine();
            text.Append(Strings.About_AllRightsReserved).AppendLine();
            text.AppendLine();
            text.Append(Strings.About_Credits).AppendLine();
            text.AppendLine();
            text.Append(Strings.About_Concept + "Jonas Weber, Lukas Brandt.").AppendLine();
            text.Append(Strings.About_Coding + "Lukas Brandt").AppendLine();
            text.Append(Strings.About_Qualitycontrol + "Jonas Weber, Tim Keller.").AppendLine();
            text.Append(Strings.About_GraphicDesign + "Lukas Brandt.");
            return text.ToString();
        }
    }
}
