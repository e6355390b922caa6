/*
 * Wraps one Outlook mail item so filing code can read its fields by string key. BeginQuery reads
 * the sender, recipients, subject, dates, direction and bodies from the mail once, and stores each
 * value as a getter in the inherited Responses dictionary. Query and RespondsTo then look up
 * lower-cased keys, and EndQuery empties the dictionary. When the filing context asks for messages
 * to be stored as documents, the mail is also saved as a .msg file in the temp folder and read
 * back as bytes. CreateItem builds one wrapper for each MailItem, and Dispose releases the wrapped
 * COM object.
 */
using Microsoft.CSharp.RuntimeBinder;
using Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.API.Constants.Syncing;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Interops;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.Outlook;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.Models.DTO.Outlook;
using braraVio.Outlook.Synchronisation.Models.DTO.Results;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace braraVio.Outlook.Synchronisation.Gateways.Capabilities
{
    internal sealed class OutlookMessage : BaseFileable, 
        IOutlookMessage, ICreator<IOutlookMessage, MailItem>
    {
        /// <summary>
        /// Set by Dispose so the COM object is released at most once.
        /// </summary>
        private bool _isDisposed;
        /// <summary>
        /// Set to null by Dispose; query members read it directly, so they need a live, undisposed
        /// mail.
        /// </summary>
        private MailItem _mail;
        private readonly IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs> _filingContext;
        /// <summary>
        /// Static, so one bitmap is shared by every instance and built on the first Image access.
        /// </summary>
        private static BitmapImage _image;

        /// <summary>
        /// Leaves _mail null; an instance built this way can still produce wrappers through
        /// CreateItem.
        /// </summary>
        public OutlookMessage(IFilingContext<SearchCategory, SearchConfiguration, 
            ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs> filingContext, 
            IInstanceFactory factory) : base(factory)
        {
            _filingContext = filingContext;
        }
        public OutlookMessage(MailItem mail, IFilingContext<SearchCategory, SearchConfiguration, 
            ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs> filingContext, 
            IInstanceFactory factory) : this(filingContext, factory)
        {
            _mail = mail;
        }

        /// <summary>
        /// The disposing flag does not change what Dispose(bool) releases, so the finalizer also
        /// releases the COM object.
        /// </summary>
        ~OutlookMessage()
        {
            Dispose(false);
        }

        public override string DataType => "braraVio.Message";
        public override string Text => _mail?.Subject;
        public override ImageSource Image
        {
            get
            {
                if (_image is not null)
                    return _image;

                var resource = System.Windows.Application.GetResourceStream(
                    new Uri("/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/outlook_msg_16.png", UriKind.RelativeOrAbsolute));

                // If the resource is not found, _image stays null, null is returned, and the next
                // access tries to load it again.
                if (resource is not null)
                {
                    // Properties are set between BeginInit and EndInit, and the image is decoded
                    // from the resource stream.
                    _image = new BitmapImage();
                    _image.BeginInit();
                    _image.StreamSource = resource.Stream;
                    _image.EndInit();
                }

                return _image;
            }
        }
       
        public override async Task BeginQuery(object importType)
        {
            await ComposeQueryResponses().ConfigureAwait(false);
        }
        public override async Task<object> Query(string key)
        {
            // Keys are registered in lower case, so "From.Name" resolves to "from.name"; the
            // exception carries the lower-cased key.
            var l_key = key.ToLower();

            // The getter returns the value captured when the responses were composed, so no
            // Outlook call happens here.
            if (Responses.TryGetValue(l_key, out Func<Task<object>> getter))
                return await getter();

            throw new KeyNotFoundException(l_key);
        }
        /// <summary>
        /// The index is ignored; for example, "to.address" returns the whole array whatever index
        /// is passed.
        /// </summary>
        public override async Task<object> Query(string key, int index)
        {
            return await Query(key);
        }
        /// <summary>
        /// Uses the same lower-casing as Query, so the two agree on which keys resolve.
        /// </summary>
        public override bool RespondsTo(string key)
        {
            return Responses.ContainsKey(key.ToLower());
        }
        public override void EndQuery()
        {
            ClearQueryResponses();
        }

        /// <summary>
        /// Delete Outlook item.
        /// </summary>
        public void Delete()
        {
            // Any exception from Outlook is caught and discarded, so Delete returns normally even
            // if the item was not removed.
            try
            {
                _mail.Delete();
            }
            catch (System.Exception) { }
        }
        /// <summary>
        /// Async delete operation.
        /// </summary>
        public Task DeleteAsync()
        {
            // Runs the synchronous Delete on a thread-pool thread.
            return Task.Run(() => Delete());
        }

        /// <summary>
        /// Dispose related resources.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// A single message has no items or folder of its own to return, so both of these members
        /// throw.
        /// </summary>
        public override Task RetrieveOlItems(string[,] fieldMappings, CancellationToken token)
        {
            throw new NotSupportedException();
        }
        public override Microsoft.Office.Interop.Outlook.Folder GetCurrentFolder()
        {
            throw new NotSupportedException();
        }

        public IOutlookMessage CreateItem(MailItem item)
        {
            // The new wrapper shares this instance's filing context and factory.
            return new OutlookMessage(item, _filingContext, Factory);
        }

        /// <summary>
        /// Build query getters.
        /// </summary>
        private async Task ComposeQueryResponses()
        {
            // Clear collected responses from previous queries
            if (Responses.Any())
                Responses.Clear();

            // MIME export
            object mime = null;
            // A null setting counts as false; mime then stays null and the "mime" key returns
            // null.
            if ((_filingContext.StoreMessageAsDocument ?? false))
            {
                var document = await GetDocumentAsync();
                mime = document;
            }
            // Sender information
            var fromName = _mail.SenderName ?? string.Empty;

            // "Anna Maria Berg" gives forename "Anna" and surname "Berg"; "Anna" gives "Anna" for
            // both; an empty name gives empty strings.
            var fromNameParts = fromName.Split([' '], StringSplitOptions.RemoveEmptyEntries);
            var fromForename = fromNameParts.FirstOrDefault() ?? string.Empty;
            var fromSurname = fromNameParts.Length > 1 ? fromNameParts.Last() : fromForename;

            var fromAddress = await GetCachedSmtpAsync(_mail.SenderEmailAddress, _mail.Application);
            // If SMTP resolution returns null, the domain is looked up from the raw sender address
            // instead.
            var fromDomain = await GetCachedDomainAsync(fromAddress ?? _mail.SenderEmailAddress, _mail.Application);

            // First recipient information
            var firstToName = string.Empty;
            var firstToForename = string.Empty;
            var firstToSurname = string.Empty;
            var firstToDomain = string.Empty;

            // To recipiens
            var allToAddresses = Array.Empty<string>();

            // Recipients helpers
            using (var pool =  Factory.Create<IComReleasePool>())
            {
                // The recipients collection goes into the pool created by this using block, and
                // the pool is disposed when the block ends.
                var com_recipients = pool.Infuse(_mail.Recipients);

                // A null collection becomes an empty list, so the code below never works on null.
                var recipients = com_recipients?
                    .OfType<Recipient>()
                    .ToList() ?? new List<Recipient>();

                // Only To recipients feed the first-recipient fields; To and Cc recipients
                // together feed the address list.
                var toRecipients = recipients.OnlyTo().ToList();
                var toAndCcRecipients = recipients.OnlyToAndCc().ToList();

                // First recipient
                var firstToRecipient = toRecipients.FirstOrDefault();

                if (firstToRecipient is not null)
                {
                    firstToName = firstToRecipient.Name ?? string.Empty;

                    var firstNameParts = firstToName.Split([' '], StringSplitOptions.RemoveEmptyEntries);
                    firstToForename = firstNameParts.FirstOrDefault() ?? string.Empty;
                    firstToSurname = firstNameParts.Length > 1 ? firstNameParts.Last() : firstToForename;
                }

                // With no To recipient, firstToRecipient is null, reading Address throws, and the
                // catch leaves firstToDomain empty.
                try
                {
                    var smtpAddress = await GetCachedSmtpAsync(firstToRecipient.Address, _mail.Application);

                    if (!string.IsNullOrWhiteSpace(smtpAddress))
                        firstToDomain = await GetCachedDomainAsync(smtpAddress, _mail.Application);
                }
                catch { }

                // All To recipients

                var allRecipientsList = new List<string>();

                // Each recipient is resolved on its own; a failure skips only that recipient.
                foreach (var recipient in toAndCcRecipients)
                {
                    try
                    {
                        var smtp = await GetCachedSmtpAsync(recipient.Address, _mail.Application);
                        smtp = smtp?.Trim();

                        if (!string.IsNullOrWhiteSpace(smtp))
                            allRecipientsList.Add(smtp);
                    }
                    catch { }
                }

                allToAddresses = allRecipientsList
                    .Distinct(StringComparer.OrdinalIgnoreCase)
                    .ToArray();
            }
       
            // Dates & subject
            
            var subject = string.IsNullOrEmpty(_mail.Subject) ? "?" : _mail.Subject;

            // Unset Outlook dates are replaced by Boundaries.DefaultOrgDateTime.
            var receivedDate = _mail.ReceivedTime.CheckIfDefault() ?
                Boundaries.DefaultOrgDateTime : _mail.ReceivedTime;

            var sentOnDate = _mail.SentOn.CheckIfDefault() ? 
                Boundaries.DefaultOrgDateTime : _mail.SentOn;

            // Uses the received time when it is set, otherwise the sent time, otherwise the
            // default date.
            var mixedDate = _mail.ReceivedTime.CheckIfDefault() ?
                _mail.SentOn.CheckIfDefault() ? Boundaries.DefaultOrgDateTime : _mail.SentOn : _mail.ReceivedTime;

            // Stays true unless the mail's parent folder has the same name as its save-sent
            // folder; any failure also leaves it true.
            var isInbound = true;
            
            try
            {
                using (var pool = Factory.Create<IComReleasePool>())
                {
                    var sentItemsFolder = pool.Infuse(_mail.SaveSentMessageFolder);
                    var storeParent = pool.Infuse(_mail.Parent) as MAPIFolder;

                    // Only folder names are compared, ignoring case, not folder identities.
                    if (storeParent is not null && sentItemsFolder is not null)
                        isInbound = !string.Equals(storeParent.Name, sentItemsFolder.Name, StringComparison.OrdinalIgnoreCase);
                }
            }
            catch (System.Exception) { isInbound = true; }
            
            // Body

            var htmlBody = _mail.HTMLBody;
            var plainBody = _mail.Body;
            // HTML is chosen whenever it is not null, even when it is an empty string.
            var mixedBody = htmlBody ?? plainBody;

            // Register queries
            Responses["mime"] = () => Task.FromResult(mime);

            // Every getter returns a value computed above, so later queries do not touch the COM
            // object.
            Responses["from.name"] = () => Task.FromResult<object>(fromName);
            Responses["from.forename"] = () => Task.FromResult<object>(fromForename);
            Responses["from.surname"] = () => Task.FromResult<object>(fromSurname);
            Responses["from.address"] = () => Task.FromResult<object>(fromAddress);
            Responses["from.domain"] = () => Task.FromResult<object>(fromDomain);

            Responses["to.address"] = () => Task.FromResult<object>(allToAddresses);

            Responses["to.name"] = () => Task.FromResult<object>(firstToName);
            Responses["to.forename"] = () => Task.FromResult<object>(firstToForename);
            Responses["to.surname"] = () => Task.FromResult<object>(firstToSurname);
            Responses["to.domain"] = () => Task.FromResult<object>(firstToDomain);

            Responses["to.addresses"] = () => Task.FromResult<object>(string.Join(";", allToAddresses));
            
            Responses["subject"] = () => Task.FromResult<object>(subject);
            
            // "date" is the received date, with the default date substituted when it is unset.
            Responses["date"] = () => Task.FromResult<object>(receivedDate);
            Responses["sentondate"] = () => Task.FromResult<object>(sentOnDate);
            Responses["mixeddate"] = () => Task.FromResult<object>(mixedDate);

            Responses["isinbound"] = () => Task.FromResult<object>(isInbound);

            Responses["content.mixed"] = () => Task.FromResult<object>(mixedBody);
            Responses["content.html"] = () => Task.FromResult<object>(htmlBody);
            Responses["content.plain"] = () => Task.FromResult<object>(plainBody);
        }
        /// <summary>
        /// Clear request routes.
        /// </summary>
        private void ClearQueryResponses()
        {
            Responses.Clear();
        }
        
        /// <summary>
        /// Saves the .MSG to TEMP folder and builds Document object.
        /// </summary>
        private async Task<Document> GetDocumentAsync()
        {
            // Both paths start as null so the finally block only deletes files that were actually
            // named.
            string msg_file = null;
            string tmp_file = null;

            try
            {
                var temp_dir = Path.GetTempPath();
                // GetTempFileName creates an empty .tmp file on disk, so it too is deleted in the
                // finally block.
                tmp_file = Path.GetTempFileName();
                // tmp_file is a full path, so Path.Combine returns temp_file unchanged;
                // "...\tmpAB12.tmp" becomes "...\tmpAB12.msg".
                var temp_file = tmp_file.Replace(".tmp", ".msg");
                msg_file = Path.Combine(temp_dir, temp_file);

                _mail.SaveAs(msg_file, OlSaveAsType.olMSG);

                // The whole file is read before the finally block deletes it.
                var bytes = await msg_file.ReadAllBytesAsync().ConfigureAwait(false);
                return new Document()
                {
                    Filename = Path.GetFileName(temp_file),
                    Bytes = bytes
                };
            }
            finally
            {
                // Only IOException is ignored during cleanup; other exceptions propagate.
                if (!string.IsNullOrEmpty(msg_file))
                {
                    try
                    {
                        if (File.Exists(msg_file))
                            File.Delete(msg_file);

                    }
                    catch (IOException) { }
                }

                if (!string.IsNullOrEmpty(tmp_file))
                {
                    try
                    {
                        if (File.Exists(tmp_file))
                            File.Delete(tmp_file);
                    }
                    catch (IOException) { }
                }
            }
           
        }
               
        /// <summary>
        /// Resolves an address to SMTP and returns the first label of its domain.
        /// </summary>
        private async Task<string> GetDomain(string address)
        {
            address = await address.ToSmtpAddressAsync(_mail.Application, Factory);
            var portions = address.Split(['@']);
            // Without an "@" the result is an empty string.
            return portions.Length > 1 ? portions.Last().Split(['.']).FirstOrDefault() : string.Empty;
        }

        /// <summary>
        /// Releases the wrapped mail COM object.
        /// </summary>
        private void Dispose(bool disposing)
        {
            if (_isDisposed) return;

            // Releases the COM object only if it is a runtime callable wrapper; _mail is cleared
            // whatever its type.
            if (_mail is not null && Marshal.IsComObject(_mail))
                Marshal.ReleaseComObject(_mail);

            _mail = null;

            _isDisposed = true;
        }
    }
}
