/*
 * Wraps one Outlook attachment as a queryable item. It answers the keys "document", "filename" and
 * "filenamewithoutextension" itself. When the attachment belongs to a mail item, it forwards every
 * other key to an IOutlookMessage built around that mail. Callers run BeginQuery, then Query or
 * RespondsTo, then EndQuery, because the answers live in the shared Responses dictionary, which
 * BeginQuery fills and EndQuery clears. The "document" answer copies the attachment through a
 * temporary file into a Document holding its name and bytes, and disposing releases the wrapped
 * message.
 */
using Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Files;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.Gateways.Capabilities;
using braraVio.Outlook.Synchronisation.UIInfrastructure.Converters;
using System;
using System.Globalization;
using System.IO;
using System.Threading.Tasks;
using System.Windows.Media;
using braraVio.Outlook.Synchronisation.Models.DTO.Outlook;

namespace braraVio.Outlook.Synchronisation.Gateways.Files
{
    internal sealed class OutlookAttachment : BaseFileable, IOutlookAttachment
    {
        #region core overwrites
        private bool _isDisposed;
        /// <summary>
        /// One converter instance is shared by all attachments; Image passes it only the
        /// attachment's file name, so the icon depends on that name alone.
        /// </summary>
        private static readonly NameToIconConverter NameToIconConverter = new NameToIconConverter();

        ~OutlookAttachment()
        {
            Dispose(false);
        }

        public override string DataType => "braraVio.Attachment";
        public override ImageSource Image => NameToIconConverter.Convert(_attachment.FileName, typeof(ImageSource), null, CultureInfo.InvariantCulture) as ImageSource;
        #endregion
        #region query overwrites
        /// <summary>
        /// The parent message builds its answers first, then the attachment adds its own. Query
        /// checks the attachment's keys before the message's, so on a clash the attachment's answer
        /// wins.
        /// </summary>
        public override async Task BeginQuery(object importType)
        {
            if (_mail != null)
            {
                await _mail.BeginQuery(importType);
            }
            await ComposeQueryResponses();
        }
        #endregion
        #region iShowable overwrites
        public override string Text => _attachment.FileName;
        #endregion

        private IOutlookMessage _mail;
        private readonly Attachment _attachment;

        /// <summary>
        /// Leaves the attachment unset; CreateItem is what builds a wrapper around a real
        /// Attachment, handing on this same factory.
        /// </summary>
        public OutlookAttachment(IInstanceFactory factory) : base(factory)
        {
        }

        public OutlookAttachment(Attachment attachment, IInstanceFactory factory)
            :this(factory)
        {
            _attachment = attachment;

            // Only a MailItem parent gets a wrapped message; for any other parent _mail stays null
            // and RespondsTo then reports only the attachment's own keys.
            if (!(_attachment.Parent is MailItem mailItem)) return;
            var message = Factory.Create<IOutlookMessage>();
            _mail = message.CreateItem(mailItem);
        }

#region query overwrites
        /// <summary>
        /// Keys are lower-cased so "FileName" matches the entry "filename"; a key the attachment
        /// does not hold goes to the wrapped message with the same lowered key.
        /// </summary>
        public override async Task<object> Query(string key)
        {
            string newKey = key.ToLower();
            if (Responses.TryGetValue(newKey, out Func<Task<object>> response))
            {
                return await response();
            }
            return await _mail.Query(newKey);
        }

        /// <summary>
        /// The index reaches only the wrapped message; the attachment's own answers ignore it.
        /// </summary>
        public override async Task<object> Query(string key, int index)
        {
            string newKey = key.ToLower();
            return Responses.TryGetValue(newKey, out Func<Task<object>> response) ? await response() : await _mail.Query(newKey, index);
        }

        public override bool RespondsTo(string key)
        {
            string context = key.ToLower();
            return _mail == null ? Responses.ContainsKey(context) : Responses.ContainsKey(context) || _mail.RespondsTo(context);
        }

        /// <summary>
        /// Clears this object's answers before the message's; after this, BeginQuery must run again
        /// before Query finds the attachment keys.
        /// </summary>
        public override void EndQuery()
        {
            ClearQueryResponses();
            _mail?.EndQuery();
        }
#endregion

#region BaseFileable overrides
        /// <summary>
        /// Both container-oriented members throw NotSupportedException for attachments.
        /// </summary>
        public override Task RetrieveOlItems(string[,] fieldMappings, System.Threading.CancellationToken token)
        {
            throw new NotSupportedException();
        }
        public override Folder GetCurrentFolder()
        {
            throw new NotSupportedException();
        }
        #endregion

        #region IOutlookAttachment implementation

        #region IOutlookAttachment implementation
        public IOutlookAttachment CreateItem(Attachment item)
        {
            return new OutlookAttachment(item, Factory);
        }

        #endregion
        #endregion
        #region QueryResponses
        void ClearQueryResponses()
        {
            Responses.Clear();
        }

        async Task ComposeQueryResponses()
        {
            // The entries are lazy delegates: registering them reads nothing from Outlook, and
            // each value is fetched only when its key is queried. The keys are lowercase to match
            // the lowering done in Query and RespondsTo.
            await Task.Run(() =>
            {
                Responses["document"] = async () => 
                    await GetDocumentAsync();

                Responses["filename"] = () => 
                    Task.FromResult<object>(_attachment.FileName);

                Responses["filenamewithoutextension"] = () =>
                    Task.FromResult<object>(Path.GetFileNameWithoutExtension(_attachment.FileName));
            }).ConfigureAwait(false);
        }

        private async Task<Document> GetDocumentAsync()
        {
            // GetTempFileName already creates an empty file under this name, and the attachment is
            // then saved into it before the extension reads the bytes back.
            string tempFile = Path.GetTempFileName();
            try
            {
                _attachment.SaveAsFile(tempFile);
                var bytes = await tempFile.ReadAllBytesAsync().ConfigureAwait(false);
                Document document = new Document
                {
                    Filename = _attachment.FileName,
                    Bytes = bytes
                };
                return document;
            }
            finally
            {
                // Deleting the temporary file is best effort: an IOException here is swallowed so
                // it cannot replace the returned document or an exception already in flight.
                try
                {
                    if (!string.IsNullOrEmpty(tempFile) && File.Exists(tempFile))
                    {
                        File.Delete(tempFile);
                    }
                }
                catch (IOException)
                {
                }
            }
        }
        #endregion

        #region Disposing
        private void Dispose(bool disposing)
        {
            // The flag makes a second call, from Dispose or the finalizer, return without
            // disposing the message again; both paths run the same steps.
            if (_isDisposed)
            {
                return;
            }
            _mail?.Dispose();
            _mail = null;
            _isDisposed = true;
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion
    }
}
