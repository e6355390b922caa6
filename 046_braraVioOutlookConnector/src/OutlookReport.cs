using System;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using log4net;
using braraVio.ePost;
using braraVio.ePost.Contracts;
using braraVio.ePost.Filing;
using braraVio.Outlook.Connector.Properties;
using Application = System.Windows.Application;
using File = System.IO.File;
using Path = System.IO.Path;
using Resources = braraVio.Outlook.Connector.Properties.Resources;
using AIS = braraVio.Interop.Data;
using AId = braraVio.Interop.DbServer;
using IQueryable = braraVio.ePost.Filing.IQueryable;
using Task = System.Threading.Tasks.Task;

namespace braraVio.Outlook.Connector
{
    using Outlook = Microsoft.Office.Interop.Outlook;

    /// <summary>
    /// Wraps an Outlook delivery report so the filing component can query it by key; only "mime",
    /// "from.name", subject, date and body carry data, the recipient and address keys answer empty
    /// strings.
    /// </summary>
    internal sealed class OutlookReport : BaseFileable, IQueryable, IDeletable, IDisposable
    {
        private bool _isDisposed;
        private Outlook.ReportItem _report;
        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        private static BitmapImage _image;

        public OutlookReport(Outlook.ReportItem post)
        {
            _report = post;
        }

        /// <summary>
        /// Releases the wrapped COM object if Dispose was never called.
        /// </summary>
        ~OutlookReport()
        {
            Dispose(false);
        }

        public void Delete()
        {
            try
            {
                _report.Delete();
            }
            catch (Exception ex)
            {
                Log.Error(ex.Message, ex);
            }
            finally
            {
            }
        }

        /// <summary>
        /// Saves the report as an .msg file in the temp folder, reads it back as bytes and deletes
        /// the copy; a failed delete is only logged, so a stray file may remain.
        /// </summary>
        private Document GetDocument()
        {
            try
            {
                var appData = Path.GetTempPath();
                // A random file name with a .msg extension is used; only that path is written and
                // deleted, and Filename holds the file name alone.
                var tempName = Path.ChangeExtension(Path.GetRandomFileName(), ".msg");
                var path = Path.Combine(appData, tempName);
                _report.SaveAs(path, Outlook.OlSaveAsType.olMSG);
                var bytes = File.ReadAllBytes(path);

                try
                {
                    if (File.Exists(path))
                    {
                        File.Delete(path);
                    }
                }
                catch (System.IO.IOException ex)
                {
                    Log.Warn(ex.Message, ex);
                }

                return new Document
                {
                    Filename = tempName,
                    Bytes = bytes
                };
            }
            finally
            {
            }
        }

        /// <summary>
        /// Called from EndQuery so the next BeginQuery can add the same keys again without a
        /// duplicate key exception.
        /// </summary>
        private void ClearQueryResponses()
        {
            Responses.Clear();
        }

        /// <summary>
        /// Responses holds lazy delegates, so nothing is read from Outlook until a key is queried;
        /// calling this twice without ClearQueryResponses throws on the duplicate keys.
        /// </summary>
        private void ComposeQueryResponses()
        {
            Responses.Add("mime", GetDocument);
            Responses.Add("from.name", () =>
            {
                using (var pool = new ComReleasePool())
                {
                    // Every COM object taken here goes into the pool so it is released when the
                    // using block ends.
                    var links = pool.Infuse(_report.Links);
                    if (links == null) return string.Empty;

                    var enumerable = links.OfType<Outlook.Link>()
                        .Select(pool.Infuse);

                    var link = enumerable.FirstOrDefault();
                    if (link == null) return string.Empty;

                    // The link is already in the pool from the Select above, so this adds it a
                    // second time.
                    pool.Infuse(link);
                    return link.Name;

                }
            });
            // Takes the first word of the sender name, so "Anna Maria Berg" gives "Anna" and an
            // empty name gives an empty string.
            Responses.Add("from.forename", () =>
                ((string) Responses["from.name"]()).Split(' ').FirstOrDefault());
            // Takes the last word, so "Anna Maria Berg" gives "Berg"; a single-word name becomes
            // both forename and surname.
            Responses.Add("from.surname", () =>
                ((string) Responses["from.name"]()).Split(' ').LastOrDefault());
            Responses.Add("to.address", () => string.Empty);
            Responses.Add("to.name", () => string.Empty);
            Responses.Add("to.forename", () => string.Empty);
            Responses.Add("to.surname", () => string.Empty);
            Responses.Add("to.domain", () => string.Empty);
            Responses.Add("to.addresses", () => string.Empty);
            Responses.Add("from.address", () =>
            {
                return string.Empty;
            });
            Responses.Add("from.domain", () => string.Empty);
            // An empty or null subject becomes "?", so the filed record is never left without a
            // subject.
            Responses.Add("subject", () => string.IsNullOrEmpty(_report.Subject) ? "?" : _report.Subject);
            Responses.Add("date", () => _report.CreationTime);
            // A report is always treated as incoming mail.
            Responses.Add("isinbound", () => true);
            Responses.Add("content.mixed", () => _report.Body);
            Responses.Add("content.html", () => _report.Body);
            Responses.Add("content.plain", () => _report.Body);
        }

        public override string DataType => "braraVio.Message";

        public override ImageSource Image
        {
            get
            {
                // The image is cached in a static field and shared by all reports; if the resource
                // is missing, null is returned and the lookup runs again next time.
                if (_image != null) return _image;

                var resourceInfo = Application.GetResourceStream(new Uri("/Assets/outlook_report_16.png",
                    UriKind.RelativeOrAbsolute));
                if (resourceInfo == null) return _image;

                _image = new BitmapImage();
                _image.BeginInit();
                _image.StreamSource = resourceInfo.Stream;
                _image.EndInit();

                return _image;
            }
        }

        public override string Text => _report.Subject;

        public override object Query(string key, int index)
        {
            return Query(key);
        }

        public override void BeginQuery()
        {
            ComposeQueryResponses();
        }

        public override void EndQuery()
        {
            ClearQueryResponses();
        }

        public override object Query(string key)
        {
            // Keys are matched in lower case, so "Subject" and "subject" find the same response;
            // an unknown key throws KeyNotFoundException.
            var lowerKey = key.ToLower();
            var function = Responses[lowerKey];
            return function();
        }

        public override bool RespondsTo(string key)
        {
            var lowerKey = key.ToLower();
            return Responses.ContainsKey(lowerKey);
        }

        /// <summary>
        /// Runs Delete on a thread-pool thread; it never faults, because Delete logs its own
        /// errors.
        /// </summary>
        public Task DeleteAsync()
        {
            return Task.Run(() => Delete());
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// The finalizer also releases the COM object, so it is released on the finalizer thread
        /// when Dispose was not called.
        /// </summary>
        private void Dispose(bool disposing)
        {
            if (_isDisposed) return;
            
            if (disposing)
            {
            }

            if (_report != null) Marshal.ReleaseComObject(_report);

            _report = null;
            _isDisposed = true;

        }

        public override Task RetrieveOlItems(string[,] fieldMappings, CancellationToken token)
        {
            throw new NotImplementedException();
        }

        public override Outlook.Folder GetCurrentFolder()
        {
            throw new NotImplementedException();
        }
    }
}
