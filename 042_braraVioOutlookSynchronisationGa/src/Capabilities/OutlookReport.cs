/*
 * Wraps an Outlook report item so the rest of the program can read it through string keys, export
 * it as an .msg document, delete it and release its COM object. BeginQuery fills the Responses map
 * with one async function per lower-case key. Query and RespondsTo look keys up in that map, and
 * EndQuery empties it, so queries belong between BeginQuery and EndQuery. The "mime" key saves the
 * item to a temporary file and returns its bytes, and the sender name keys read the item's first
 * link.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using Document = braraVio.Outlook.Synchronisation.Models.DTO.Outlook.Document;

namespace braraVio.Outlook.Synchronisation.Gateways.Capabilities
{
    using System.Threading.Tasks;
    using Microsoft.Office.Interop.Outlook;
    using API.Interfaces.Managers.Interops;

    internal sealed class OutlookReport : BaseFileable, IOutlookReport
    {
        /// <summary>
        /// Static, so the icon is loaded once and shared by every instance; it stays null while the
        /// resource cannot be found.
        /// </summary>
        private static BitmapImage _image;
        private bool                _isDisposed;
        private ReportItem          _report;

        public OutlookReport(IInstanceFactory factory)
            : base(factory) { }

        public OutlookReport(ReportItem post, IInstanceFactory factory)
            : this(factory)
        {
            _report = post;
        }

        /// <summary>
        /// The finalizer runs only if Dispose was not called, and it still releases the COM object,
        /// because Dispose(bool) does the same work whatever the flag is.
        /// </summary>
        ~OutlookReport()
        {
            Dispose(false);
        }

        #region Overrides of AObject

        public override string DataType => "braraVio.Message";

        public override ImageSource Image
        {
            get
            {
                if (_image is not null)
                {
                    return _image;
                }

                var streamResourceInfo =
                    global::System.Windows.Application.GetResourceStream(new Uri("/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/outlook_report_16.png",
                                                                                 UriKind.RelativeOrAbsolute));

                // With the resource missing the cached field is still null, so null is returned
                // and the lookup is tried again on the next call.
                if (streamResourceInfo is null)
                {
                    return _image;
                }

                _image = new BitmapImage();
                _image.BeginInit();
                _image.StreamSource = streamResourceInfo.Stream;
                _image.EndInit();

                return _image;
            }
        }

        public override string Text => _report.Subject;

        public override async Task BeginQuery(object importType)
        {
            await ComposeQueryResponses();
        }

        /// <summary>
        /// The index is ignored, because each key here yields a single value.
        /// </summary>
        public override async Task<object> Query(string key, int index)
        {
            return await Query(key);
        }

        public override async Task<object> Query(string key)
        {
            // Keys are stored in lower case, so "Subject" finds the "subject" entry; a key missing
            // from the map, including any key before BeginQuery, throws KeyNotFoundException
            // carrying the lower-cased key.
            var lcKey = key.ToLower();

            return Responses.TryGetValue(lcKey, out var func) ? await func() : throw new KeyNotFoundException(lcKey);
        }

        public override bool RespondsTo(string key)
        {
            var lcKey = key.ToLower();

            return Responses.ContainsKey(lcKey);
        }

        public override void EndQuery()
        {
            ClearQueryResponses();
        }

        #endregion

        #region Implementation of IDeletable

        /// <inheritdoc />
        public async Task DeleteAsync()
        {
            await Delete();
        }

        #endregion

        #region Implementation of IDisposable

        public void Dispose()
        {
            Dispose(true);
            // Skips the finalizer, since the COM object has already been released.
            GC.SuppressFinalize(this);
        }

        #endregion

        #region Overrides of BaseGateway

        public override Task RetrieveOlItems(string[,] fieldMappings, CancellationToken token)
        {
            throw new NotImplementedException();
        }

        public override Folder GetCurrentFolder()
        {
            throw new NotImplementedException();
        }

        #endregion

        #region Implementation of ICreator<out IOutlookReport,in ReportItem>

        /// <summary>
        /// Builds a separate wrapper for the given item that shares this instance's factory, and
        /// leaves this instance's own report untouched.
        /// </summary>
        public IOutlookReport CreateItem(ReportItem item)
        {
            return new OutlookReport(item, Factory);
        }

        #endregion

        #region Methods

        private async Task ComposeQueryResponses()
        {
            // The functions are only stored here, not run, so no COM call happens until a key is
            // queried.
            await Task.Run(() =>
            {
                Responses["mime"] = async () => await GetDocumentAsync();
                Responses["from.name"] = Func_FromName;
                // Both name parts come from the from.name entry split on spaces. "Alpha Beta
                // Gamma" gives forename "Alpha" and surname "Gamma", a single word gives that word
                // for both, and an empty name gives an empty string for both.
                Responses["from.forename"] = async () => (await Responses["from.name"]())?.ToString().Split(' ').FirstOrDefault();
                Responses["from.surname"] = async () => (await Responses["from.name"]())?.ToString().Split(' ').LastOrDefault();
                // These recipient and sender keys answer with empty strings rather than being
                // absent, so RespondsTo reports them as known.
                Responses["to.address"] = () => Task.FromResult<object>(string.Empty);
                Responses["to.name"] = () => Task.FromResult<object>(string.Empty);
                Responses["to.forename"] = () => Task.FromResult<object>(string.Empty);
                Responses["to.surname"] = () => Task.FromResult<object>(string.Empty);
                Responses["to.domain"] = () => Task.FromResult<object>(string.Empty);
                Responses["to.addresses"] = () => Task.FromResult<object>(string.Empty);
                Responses["from.address"] = () => Task.FromResult<object>(string.Empty);
                Responses["from.domain"] = () => Task.FromResult<object>(string.Empty);
                // A null or empty subject becomes "?".
                Responses["subject"] = () => Task.FromResult<object>(string.IsNullOrEmpty(_report.Subject) ? "?" : _report.Subject);
                Responses["date"] = () => Task.FromResult<object>(_report.CreationTime);
                // Every report counts as inbound, and all three content keys return the same Body
                // text.
                Responses["isinbound"] = () => Task.FromResult<object>(true);
                Responses["content.mixed"] = () => Task.FromResult<object>(_report.Body);
                Responses["content.html"] = () => Task.FromResult<object>(_report.Body);
                Responses["content.plain"] = () => Task.FromResult<object>(_report.Body);
            });
        }

        private async Task<Document> GetDocumentAsync()
        {
            string tempPath = null;
            string createdTempFile = null;

            try
            {
                var temporaryPath = Path.GetTempPath();
                // GetTempFileName creates an empty .tmp file. Both that file and the renamed .msg
                // path are deleted later. The returned value is already a
                // full path, so the Combine below yields that same path.
                createdTempFile = Path.GetTempFileName();
                // For example, a temp file ending in tmp1A2.tmp gives tmp1A2.msg, and SaveAs then
                // writes the item to that path.
                var temporaryFile = createdTempFile.Replace(".tmp", ".msg");

                tempPath = Path.Combine(temporaryPath, temporaryFile);

                _report.SaveAs(tempPath, OlSaveAsType.olMSG);

                // The bytes are read before the finally block deletes the file.
                var bytes = await tempPath.ReadAllBytesAsync().ConfigureAwait(false);

                // Filename holds the file name alone, not the temporary path.
                return new Document
                {
                    Filename = Path.GetFileName(temporaryFile),
                    Bytes    = bytes
                };
            }
            finally
            {
                // Cleanup failures are swallowed, so they neither replace the returned document
                // nor hide an exception thrown by SaveAs or by the read.
                try
                {
                    if (!string.IsNullOrEmpty(tempPath) &&
                        File.Exists(tempPath))
                    {
                        File.Delete(tempPath);
                    }

                    if (!string.IsNullOrEmpty(createdTempFile) &&
                        File.Exists(createdTempFile))
                    {
                        File.Delete(createdTempFile);
                    }
                }
                catch (IOException)
                {
                }
            }
        }

        private void ClearQueryResponses()
        {
            Responses.Clear();
        }

        private async Task Delete()
        {
            // Runs the COM call on a pool thread and ignores every exception, so DeleteAsync
            // completes normally even when the delete fails.
            await Task.Run(() =>
            {
                try
                {
                    _report.Delete();
                }
                catch (global::System.Exception)
                {
                    // ignored
                }
            }).ConfigureAwait(false);
        }

        private void Dispose(bool disposing)
        {
            // The flag makes repeated calls do nothing. After the first call _report is null, so
            // Text and the query functions can no longer read it.
            if (_isDisposed)
            {
                return;
            }

            if (_report is not null && System.Runtime.InteropServices.Marshal.IsComObject(_report))
            {
                System.Runtime.InteropServices.Marshal.ReleaseComObject(_report);
            }

            _report = null;

            _isDisposed = true;
        }

        private Task<object> Func_FromName()
        {
            // Each COM object fetched here is passed to the pool's Infuse. The using declaration
            // disposes the pool when the method returns, after item.Name has been read.
            using var releasePool = Factory.Create<IComReleasePool>();
            var       items       = releasePool.Infuse(_report.Links);
            // Only the first Link is used; when there are no links the result is an empty string.
            var       item        = items?.OfType<Link>().Select(releasePool.Infuse).FirstOrDefault();

            if (item is not null)
            {
                releasePool.Infuse(item);

                return Task.FromResult<object>(item.Name);
            }

            return Task.FromResult<object>(string.Empty);
        }

        #endregion
    }
}
