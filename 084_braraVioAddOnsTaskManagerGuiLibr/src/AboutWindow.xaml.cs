/*
 * Builds the About dialog's text from localized resource strings, the product version read from
 * the executing assembly's file metadata and fixed contributor lines, then shows it in a flow
 * document reader; the close button just closes the window.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Media;
using System.Reflection;
using braraVio.AddOns.TaskManager.Gui.Library.Resources.Globalization;
using System.Diagnostics;
using System.Text;

namespace braraVio.AddOns.TaskManager.Gui.Library
{
    /// <summary>
    /// Interaction logic for AboutWindow.xaml
    /// </summary>
    public partial class AboutWindow : Window
    {
        public AboutWindow()
        {
            InitializeComponent();

            btnClose.Click += btnClose_Click;

            // The local variable has the same name as the method, so the this. prefix makes the
            // call resolve to the method.
            string InfoText = this.InfoText();

            Paragraph aboutParagraph = new Paragraph();
            aboutParagraph.FontSize = 10;
            aboutParagraph.FontFamily = new FontFamily("Verdana");
            aboutParagraph.TextAlignment = TextAlignment.Left;
            
            // All text goes into one paragraph as a single run, so the 10-point Verdana settings
            // apply to everything; line breaks come from the newlines inside the built string.
            aboutParagraph.Inlines.Add(InfoText); 

            FlowDocument aboutFlowDoc = new FlowDocument();
            aboutFlowDoc.Blocks.Add(aboutParagraph);
            flowDocReader.Document = aboutFlowDoc;
        }

        void btnClose_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        string InfoText()
        {
            // ProductVersion comes from the version resource of the assembly file on disk and is
            // appended directly after the program name, with no separator added here.
            string pVersion = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).ProductVersion.ToString();

            StringBuilder sBuilder = new StringBuilder();

            sBuilder.Append(Strings.About_ProgramName);
            sBuilder.Append(pVersion);
            sBuilder.AppendLine();
            sBuilder.Append(Strings.About_Copyright);
            // Two AppendLine calls in a row leave an empty line between blocks, while a single
            // call only ends the current line.
            sBuilder.AppendLine();
            sBuilder.AppendLine();
            sBuilder.Append(Strings.About_AllRightsReserved);
            sBuilder.AppendLine();
            sBuilder.AppendLine();
            sBuilder.Append(Strings.About_Credits);
            sBuilder.AppendLine();
            sBuilder.AppendLine();
            // Each credit line is a localized label followed by fixed names; the last line gets no
            // trailing newline.
            sBuilder.Append(Strings.About_Concept + "Jonas Weber, Lukas Hartmann.");
            sBuilder.AppendLine();
            sBuilder.Append(Strings.About_Coding + "Jonas Weber, Peter Lang, Tobias Keller.");
            sBuilder.AppendLine();
            sBuilder.Append(Strings.About_Qualitycontrol + "Lukas Hartmann, Jonas Weber, Daniel Roth.");
            sBuilder.AppendLine();
            sBuilder.Append(Strings.About_GraphicDesign + "Tobias Keller, Peter Lang.");

            return sBuilder.ToString();
        }
    }
}
