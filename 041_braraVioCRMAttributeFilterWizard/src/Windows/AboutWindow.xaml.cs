/*
 * Builds and shows the About window: the constructor wires the close button, gets one plain-text
 * block from InfoText, wraps it in a single Verdana 10pt paragraph inside a new FlowDocument and
 * hands that to the reader control. InfoText joins localized labels from Strings with the product
 * version and fixed credit lines.
 */
using System.Diagnostics;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Media;
using braraVio.CRM.AttributeFilterWizard.UI.Resources.Localization;

namespace braraVio.CRM.AttributeFilterWizard.UI.Windows
{
	/// <summary>
	/// Interaction logic for AboutWindow.xaml
	/// </summary>
	public partial class AboutWindow : Window
	{
		#region Constructors

		/// <summary>
		/// Konstruktor der Klasse
		/// </summary>
		public AboutWindow()
		{
			InitializeComponent();
			// The handler is attached after InitializeComponent, because btnClose exists only once
			// the XAML has loaded.
			this.btnClose.Click += btnClose_Click;

			string text = this.InfoText();
			Paragraph paragraph = new Paragraph();
			paragraph.FontSize = 10;
			paragraph.FontFamily = new FontFamily("Verdana");
			paragraph.TextAlignment = TextAlignment.Left;
			paragraph.Inlines.Add(text);

			FlowDocument document = new FlowDocument();
			document.Blocks.Add(paragraph);

			this.flowDocReader.Document = document;
		}

		#endregion Constructors

		/// <summary>
		/// Schliesst das Fenster
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		void btnClose_Click(object sender, RoutedEventArgs e)
		{
			this.Close();
		}

		/// <summary>
		/// Erstellt den Hilfetext
		/// </summary>
		/// <returns></returns>
		private string InfoText()
		{
			// The version is read from the file metadata of the executing assembly on disk, so
			// ProductVersion is shown.
			string version = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).ProductVersion.ToString();
			StringBuilder sb = new StringBuilder();
			sb.Append(Strings.About_ProgramName + " ");
			sb.Append(version).AppendLine();
			sb.Append(Strings.About_Copyright).AppendLine();
			// The text is added as one inline, so these empty lines are what separate the
			// sections.
			sb.AppendLine();
			sb.Append(Strings.About_AllRightsReserved).AppendLine();
			sb.AppendLine();
			sb.Append(Strings.About_Credits).AppendLine();
			sb.AppendLine();
			sb.Append(Strings.About_Concept + " Max Mustermann, Erika Musterfrau, Jan Beispiel.").AppendLine();
			sb.Append(Strings.About_Coding + " Max Mustermann, Erika Musterfrau.").AppendLine();
			sb.Append(Strings.About_Qualitycontrol + " Jan Beispiel, Lena Probe").AppendLine();
			sb.Append(Strings.About_GraphicDesign + " Max Mustermann.");
			return sb.ToString();
		}
	}
}
