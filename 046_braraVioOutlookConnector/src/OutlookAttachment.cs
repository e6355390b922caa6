/*
 * Wraps a single Outlook attachment as a fileable item with its own name, icon and file fields.
 * When the attachment's parent is a mail, an OutlookMessage wrapper is built for it, and every key
 * this class does not answer is passed on to that wrapper. BeginQuery starts the mail's query
 * before composing the local responses, and EndQuery tears them down in reverse order. Local keys
 * take precedence over mail keys.
 */
using System;
using System.Globalization;
using System.IO;
using System.Reflection;

using log4net;

using Microsoft.Office.Interop.Outlook;

using braraVio.ePost.Contracts;
using braraVio.ePost.Filing;

namespace braraVio.Outlook.Connector
{
    /// <summary>
    /// A decorator for <see cref="Attachment"/> to be used when filing individual attachments.
    /// </summary>
    /// <remarks>
    /// Implemented using the 🖇 Decorator pattern.
    /// </remarks>
    public sealed class OutlookAttachment : BaseFileable, IQueryable
    {
        /// <summary>
        /// One converter is shared by all instances to pick an icon from the attachment's file
        /// name.
        /// </summary>
        private static readonly NameToIconConverter NameToIconConverter = new NameToIconConverter();
        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        private readonly Attachment _attachment;
        private bool _isDisposed;
        private OutlookMessage _mail;

        public OutlookAttachment(Attachment attachment)
        {
            _attachment = attachment;
            // Only a MailItem parent gets a wrapper. For any other parent, _mail stays null and
            // only the local keys can be answered.
            if (_attachment.Parent is MailItem mail)
            {
                _mail = new OutlookMessage(mail);
            }
        }

        ~OutlookAttachment()
        {
            Dispose(false);
        }

        public override void BeginQuery()
        {
            _mail?.BeginQuery();
            ComposeQueryResponses();
        }

        public override void EndQuery()
        {
            ClearQueryResponses();
            _mail?.EndQuery();
        }

        private void ClearQueryResponses()
        {
            Responses.Clear();
        }

        public override string DataType
        {
            get => "braraVio.Attachment";
        }
        public override System.Windows.Media.ImageSource Image {
            get {
                return NameToIconConverter
                           .Convert(_attachment.FileName, typeof(System.Windows.Media.ImageSource), null,
                                    CultureInfo.InvariantCulture) as System.Windows.Media.ImageSource;
            }
        }
        public override string Text { get => _attachment.FileName; }

        public override bool RespondsTo(string key)
        {
            var lower = key.ToLower();
            if (_mail == null)
            {
                return Responses.ContainsKey(lower);
            }

            // The key is lower-cased before delegating, so the mail wrapper receives it in the
            // same form as local lookups.
            return Responses.ContainsKey(lower) || _mail.RespondsTo(lower);
        }

        public override object Query(string key)
        {
            var k = key.ToLower();
            return Responses.ContainsKey(k) ? Responses[k]() : _mail.Query(k);
        }

        public override object Query(string key, int index)
        {
            var k = key.ToLower();
            // The index is passed only to the mail's lookup, because the local fields are
            // single-valued and ignore it.
            return !Responses.ContainsKey(k) ? _mail.Query(k, index) : Responses[k]();
        }

        private void ComposeQueryResponses()
        {
            // The Document is built lazily, so the attachment is saved and read afresh each time
            // "document" is queried, and never if it is not.
            Responses.Add("document",
                          () => new Document
                                {
                                    Filename = _attachment.FileName,
                                    Bytes = ReadAttachment()
                                });
            Responses.Add("filename", () => _attachment.FileName);
            Responses.Add("filenamewithoutextension", () => Path.GetFileNameWithoutExtension(_attachment.FileName));
        }

        private byte[] ReadAttachment()
        {
            // GetTempFileName creates an empty file with a unique name, and SaveAsFile then writes
            // the attachment contents over it.
            var fileName = Path.GetTempFileName();
            _attachment.SaveAsFile(fileName);
            var result = File.ReadAllBytes(fileName);

            // A failed deletion is only logged, so the bytes are still returned even if a temp
            // file is left behind.
            try
            {
                if (File.Exists(fileName))
                {
                    File.Delete(fileName);
                }
            }
            catch (IOException ex)
            {
                Log.Warn(ex.Message, ex);
            }

            return result;
        }

        public void Dispose()
        {
            Dispose(true);
            // After an explicit dispose the finalizer is suppressed, so it does not run again.
            GC.SuppressFinalize(this);
        }

        private void Dispose(bool disposing)
        {
            if (_isDisposed) return;

            if (disposing)
            {
                // free managed resources
            }

            // Only the parent mail wrapper is disposed here, and the _attachment COM object is
            // left as it is.
            _mail?.Dispose();
            _mail = null;

            _isDisposed = true;
        }
    }
}
