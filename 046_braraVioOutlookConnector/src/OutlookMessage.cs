/*
 * Wraps one Outlook mail item as a fileable object that answers named queries about its sender,
 * recipients, dates, direction, body and an optional saved .msg copy. BeginQuery fills the
 * inherited Responses table with one delegate per lower-case key, Query looks a key up and runs
 * its delegate against the live mail item, and EndQuery empties the table again. Query depends on
 * BeginQuery having run first. The object owns the mail item's COM reference, releasing it on
 * Dispose or finalization, and every instance shares a single cached icon.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using braraVio.ePost;
using braraVio.ePost.Contracts;
using braraVio.ePost.Filing;

// ReSharper disable LoopCanBeConvertedToQuery

namespace braraVio.Outlook.Connector
{
    using log4net;
    using Microsoft.Office.Interop.Outlook;
    using braraVio.Outlook.Synchronisation.Shared.Constants.Syncing;
    using braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.Outlook;
    using braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.System;
    using Exception = System.Exception;
    using Application = System.Windows.Application;
    using System.Threading.Tasks;
    using Folder = Microsoft.Office.Interop.Outlook.Folder;
    using Recipient = Microsoft.Office.Interop.Outlook.Recipient;

    /// <summary>
    /// Values are read from the mail item only when a key is queried, not when the table is built,
    /// so they reflect the item at query time.
    /// </summary>
    internal sealed class OutlookMessage : BaseFileable, braraVio.ePost.Filing.IQueryable, IDeletable, IDisposable
    {
        private bool _isDisposed;

        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod()?.DeclaringType);

        private MailItem _mail;
        /// <summary>
        /// Static, so the icon is loaded once and then shared by every message instance.
        /// </summary>
        private static BitmapImage _image;

        #region construction

        public OutlookMessage(MailItem mail)
        {
            _mail = mail;
        }

        ~OutlookMessage()
        {
            Dispose(false);
        }

        public override string DataType => "braraVio.Message";

        public override string Text => _mail.Subject;

        public override ImageSource Image
        {
            get
            {
                // Once the resource has loaded, later calls return the cached bitmap without
                // opening the stream again.
                if (_image != null)
                    return _image;

                var imageUri = new Uri("/Assets/outlook_msg_16.png", UriKind.RelativeOrAbsolute);
                var info = Application.GetResourceStream(imageUri);

                // If the resource is missing, _image is still null here, so the getter returns
                // null and tries to load it again on the next call.
                if (info == null)
                    return _image;

                _image = new BitmapImage();
                _image.BeginInit();
                _image.StreamSource = info.Stream;
                _image.EndInit();

                return _image;
            }
        }

        /// <summary>
        /// The index is ignored; each key has exactly one value.
        /// </summary>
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

        #endregion

        public void Delete()
        {
            try
            {
                _mail.Delete();
            }
            catch (Exception ex)
            {
                Log.Error(ex.Message, ex);
            }
        }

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
        /// Keys are stored in lower case, so lookup is case-insensitive: "From.Name" becomes
        /// "from.name". An unknown key is not guarded here, so RespondsTo can be checked first.
        /// </summary>
        public override object Query(string key)
        {
            var responseKey = key.ToLower();
            var response = Responses[responseKey];

            return response();
        }

        public override bool RespondsTo(string key)
        {
            return Responses.ContainsKey(key.ToLower());
        }

        #region private

        private void ComposeQueryResponses()
        {
            // Clearing first means a second BeginQuery without an EndQuery rebuilds the table
            // instead of adding the same keys twice.
            if (Responses.Any())
                Responses.Clear();

            // StoreMessageAsDocument may be null or false; in both cases "mime" yields null and no
            // temporary file is written.
            if (ThisAddIn.FilingContext.StoreMessageAsDocument != true)
                Responses.Add("mime", () => null);
            else
                Responses.Add("mime", GetDocument);

            Responses.Add("from.name", () => _mail.SenderName);
            // The name is split on single spaces. For "Ada Lovelace", forename is "Ada" and
            // surname is "Lovelace". A one-word name yields the same word for both, and a null
            // name yields "".
            Responses.Add("from.forename", () => (_mail.SenderName ?? string.Empty).Split(' ').FirstOrDefault() ?? string.Empty);
            Responses.Add("from.surname", () => (_mail.SenderName ?? string.Empty).Split(' ').LastOrDefault() ?? string.Empty);

            Responses.Add("to.address", () =>
            {
                using var pool = new ComReleasePool();

                var recipients = pool.Infuse(_mail.Recipients);
                // Unlike the other "to." keys, this one includes Cc recipients. ToArray runs the
                // query before the pool is disposed at the end of the lambda, and blank addresses
                // are dropped.
                return recipients.OfType<Recipient>().OnlyToAndCc().Select(x => x.Address.ToSmtpAddress(_mail.Application)?.Trim())
                    .Where(s => !string.IsNullOrWhiteSpace(s)).ToArray();
            });

            Responses.Add("to.name", () =>
            {
                string name;
                using (var pool = new ComReleasePool())
                {
                    var recipients = pool.Infuse(_mail.Recipients);
                    // Only the first To recipient is used. With no To recipients, the result is
                    // "".
                    name = recipients?.OfType<Recipient>().OnlyTo().Select(x => x.Name ?? string.Empty).FirstOrDefault() ?? string.Empty;
                }

                return name;
            });

            Responses.Add("to.forename", () =>
            {
                string to;
                using (var pool = new ComReleasePool())
                {
                    var recipients = pool.Infuse(_mail.Recipients);
                    to = recipients?.OfType<Recipient>().OnlyTo()
                        .Select(x => pool.Infuse(x).Name ?? string.Empty).FirstOrDefault();
                }

                // Splitting happens after the pool scope ends, because only the plain string is
                // needed by then.
                return to?.Split(' ').FirstOrDefault() ?? string.Empty;
            });

            Responses.Add("to.surname", () =>
            {
                string to;
                using (var pool = new ComReleasePool())
                {
                    var recipients = pool.Infuse(_mail.Recipients);
                    to = recipients?.OfType<Recipient>().OnlyTo().Select(x => pool.Infuse(x).Name).FirstOrDefault();
                }

                return to?.Split(' ').LastOrDefault() ?? string.Empty;
            });

            Responses.Add("from.address", () => _mail.SenderEmailAddress.ToSmtpAddress(_mail.Application));
            Responses.Add("from.domain", () => GetDomain(_mail.SenderEmailAddress));

            Responses.Add("to.domain", () =>
            {
                using var pool = new ComReleasePool();
                
                var recipients = pool.Infuse(_mail.Recipients);
                // Only the first To recipient's domain is returned, or null when there is none.
                return recipients.OfType<Recipient>().OnlyTo().Select(x => GetDomain(x.Address.ToSmtpAddress(_mail.Application))).FirstOrDefault();
            });

            // The addresses of to.address, joined with ";" into one string.
            Responses.Add("to.addresses", () => string.Join(";", (string[])Responses["to.address"]()));
            Responses.Add("subject", () => string.IsNullOrEmpty(_mail.Subject) ? "?" : _mail.Subject);
            // A received time that CheckIfDefault flags is replaced with the boundary default
            // date, so callers never see the unset value.
            Responses.Add("date", () => _mail.ReceivedTime.CheckIfDefault() ? Boundaries.DefaultOrgDateTime : _mail.ReceivedTime);
            Responses.Add("sentondate", () => _mail.SentOn.CheckIfDefault() ? Boundaries.DefaultOrgDateTime : _mail.SentOn);
            // Prefers the received time, falls back to the sent time, and uses the default date
            // only when both are unset.
            Responses.Add("mixeddate", () => _mail.ReceivedTime.CheckIfDefault() ? _mail.SentOn.CheckIfDefault() ? Boundaries.DefaultOrgDateTime : _mail.SentOn : _mail.ReceivedTime);

            Responses.Add("isinbound", () =>
            {
                using var pool = new ComReleasePool();

                // Variation of proposed VBA code from this article: https://stackoverflow.com/questions/46341128/how-to-tell-if-a-mailitem-is-incoming-or-an-outgoing-in-vba-in-outlook-for-win-10

                var key = pool.Infuse(_mail.Parent) as MAPIFolder;

                try
                {
                    var sentFolder = pool.Infuse(_mail.SaveSentMessageFolder);
                    // The message counts as outbound only when both folders are readable and its
                    // parent folder has the same name as the sent-items folder. Otherwise it
                    // counts as inbound.
                    return key == null || sentFolder == null || key.Name != _mail.SaveSentMessageFolder.Name;
                }
                catch (Exception ex)
                {
                    Log.Warn("Cannot read property 'mail.SaveSentMessageFolder'", ex);
                    // If the sent folder cannot be read, the message is treated as inbound.
                    return true;
                }
            });

            // HTML is preferred, and plain text is used only when HTMLBody is null.
            Responses.Add("content.mixed", () => _mail.HTMLBody ?? _mail.Body);
            Responses.Add("content.html", () => _mail.HTMLBody);
            Responses.Add("content.plain", () => _mail.Body);
        }

        private void ClearQueryResponses()
        {
            Responses.Clear();
        }

        private Document GetDocument()
        {
            var tempPath = System.IO.Path.GetTempPath();
            // A random file name with a .msg extension is used; only that path is saved to and
            // deleted here.
            var tmpFilename = System.IO.Path.ChangeExtension(System.IO.Path.GetRandomFileName(), ".msg");
            var tmpSaveAsPath = Path.Combine(tempPath, tmpFilename);

            // The item is written to disk as an Outlook .msg file so that its bytes can be read
            // back.
            _mail.SaveAs(tmpSaveAsPath, OlSaveAsType.olMSG);

            var bytes = File.ReadAllBytes(tmpSaveAsPath);
            // Only IOException is caught, so a failed delete is logged and leaves the file behind
            // while the bytes are still returned.
            try
            {
                if (File.Exists(tmpSaveAsPath))
                {
                    File.Delete(tmpSaveAsPath);
                }
            }
            catch (IOException ex)
            {
                Log.Error(ex.Message, ex);
            }

            return new Document
            {
                Filename = tmpFilename,
                Bytes = bytes
            };
        }

        private string GetDomain(string address)
        {
            address = address.ToSmtpAddress(_mail.Application);
            var split = address.Split('@');
            return split.Length > 1 ? split.Last().Split('.').FirstOrDefault() : string.Empty;
        }

        /// <summary>
        /// The disposing flag is not consulted; the COM reference is released whether this is
        /// called from Dispose or from the finalizer, and _isDisposed makes repeated calls do
        /// nothing.
        /// </summary>
        private void Dispose(bool disposing)
        {
            if (_isDisposed)
                return;

            if (_mail != null && Marshal.IsComObject(_mail))
            {
                Marshal.ReleaseComObject(_mail);
            }

            // Clearing the field makes any later query on the mail item fail instead of using a
            // released COM object.
            _mail = null;
            _isDisposed = true;
        }

        #endregion
    }
}
