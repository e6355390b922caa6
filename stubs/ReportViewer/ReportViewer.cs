// Stand-in for Microsoft ReportViewer's WinForms control (ReportViewer, LocalReport, ServerReport,
// ReportDataSource, ReportParameter, the hyperlink event and the enumerations the project uses).
// It is a plain control: RefreshReport renders nothing, it reads the local .rdlc (an RDL XML file)
// and shows the report's name, its parameters and the rows of each data source as text; a server
// report shows its server and path. The toolbar settings are kept.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Linq;
using System.Net;
using System.Text;
using System.Windows.Forms;
using System.Xml.Linq;

namespace Microsoft.Reporting.WinForms
{
    /// <summary>
    /// Keeps what the callers set on the viewer and its reports so that RefreshReport can list it:
    /// parameters are stored under their names with their values joined by commas, and Reset swaps
    /// in fresh report objects.
    /// </summary>
    public enum ProcessingMode { Local, Remote }
    public enum ZoomMode { Percent, FullPage, PageWidth }

    public class ReportParameter
    {
        public ReportParameter(string name, string value) { Name = name; Values.Add(value); }
        public string Name { get; set; }
        public List<string> Values { get; } = new List<string>();
    }

    public class ReportDataSource
    {
        public ReportDataSource(string name) { Name = name; }
        public string Name { get; set; }
        public object Value { get; set; }
    }

    public class ReportDataSourceCollection : Collection<ReportDataSource> { }

    public class LocalReport
    {
        public bool EnableHyperlinks { get; set; }
        public bool EnableExternalImages { get; set; }
        public string ReportPath { get; set; }
        public ReportDataSourceCollection DataSources { get; } = new ReportDataSourceCollection();
        internal readonly Dictionary<string, string> Parameters = new Dictionary<string, string>();

        public void SetParameters(IEnumerable<ReportParameter> parameters)
        {
            foreach (var parameter in parameters) Parameters[parameter.Name] = string.Join(",", parameter.Values);
        }
    }

    public interface IReportServerCredentials { }

    public class ReportServerCredentials : IReportServerCredentials
    {
        public ICredentials NetworkCredentials { get; set; }
    }

    public class ServerReport
    {
        public string ReportPath { get; set; }
        public Uri ReportServerUrl { get; set; }
        public string BearerToken { get; set; }
        public ReportServerCredentials ReportServerCredentials { get; } = new ReportServerCredentials();
    }

    public class HyperlinkEventArgs : System.ComponentModel.CancelEventArgs
    {
        public HyperlinkEventArgs(string hyperlink) { Hyperlink = hyperlink; }
        public string Hyperlink { get; }
    }

    public delegate void HyperlinkEventHandler(object sender, HyperlinkEventArgs e);

    public class ReportViewer : UserControl
    {
        private readonly TextBox _view = new TextBox { Dock = DockStyle.Fill, Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both };

        public ReportViewer() { Controls.Add(_view); }

        /// <summary>
        /// Never raised in this stub; the real viewer raises it when a hyperlink in a rendered
        /// report is clicked.
        /// </summary>
        public event HyperlinkEventHandler Hyperlink;

        public LocalReport LocalReport { get; private set; } = new LocalReport();
        public ServerReport ServerReport { get; private set; } = new ServerReport();
        public ProcessingMode ProcessingMode { get; set; }
        public ZoomMode ZoomMode { get; set; }
        public int DocumentMapWidth { get; set; }
        public bool ShowBackButton { get; set; } = true;
        public bool ShowDocumentMapButton { get; set; } = true;
        public bool ShowFindControls { get; set; } = true;
        public bool ShowPageNavigationControls { get; set; } = true;
        public bool ShowRefreshButton { get; set; } = true;
        public bool ShowProgress { get; set; } = true;
        public bool ShowZoomControl { get; set; } = true;
        public bool ShowStopButton { get; set; } = true;
        public bool ShowToolBar { get; set; } = true;

        /// <summary>The text that the last RefreshReport showed.</summary>
        public string ReportText => _view.Text;

        // Back to an empty viewer with new local and server reports.
        public void Reset()
        {
            LocalReport = new LocalReport();
            ServerReport = new ServerReport();
            ProcessingMode = ProcessingMode.Local;
            _view.Text = "";
        }

        public void RefreshReport()
        {
            var text = new StringBuilder();
            if (ProcessingMode == ProcessingMode.Remote)
            {
                text.AppendLine("Server report " + ServerReport.ReportPath + " on " + ServerReport.ReportServerUrl);
            }
            else
            {
                var report = XDocument.Load(LocalReport.ReportPath);
                text.AppendLine("Report " + System.IO.Path.GetFileNameWithoutExtension(LocalReport.ReportPath));
                foreach (var parameter in report.Descendants().Where(e => e.Name.LocalName == "ReportParameter"))
                {
                    var name = (string)parameter.Attribute("Name");
                    text.AppendLine(name + " = " + (LocalReport.Parameters.TryGetValue(name, out var value) ? value : ""));
                }
                foreach (var dataSet in report.Descendants().Where(e => e.Name.LocalName == "DataSet"))
                {
                    var name = (string)dataSet.Attribute("Name");
                    // Only a DataTable value is counted, so any other value, such as a list or a
                    // BindingSource, reads as no data source here, while the real viewer also
                    // accepts enumerables and binding sources.
                    var rows = LocalReport.DataSources.FirstOrDefault(d => d.Name == name)?.Value as DataTable;
                    text.AppendLine(name + ": " + (rows == null ? "no data source" : rows.Rows.Count + " rows"));
                }
            }
            _view.Text = text.ToString();
        }
    }
}
