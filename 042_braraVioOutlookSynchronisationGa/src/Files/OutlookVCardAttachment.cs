namespace braraVio.Outlook.Synchronisation.Gateways.Files
{
    using System;
    using System.IO;
    using System.Runtime.InteropServices;
    using System.Threading;
    using System.Windows;
    using System.Windows.Media;
    using System.Windows.Media.Imaging;
    using System.Windows.Resources;
    using System.Threading.Tasks;
    using API.Interfaces.Gateways.Capabilities;
    using API.Interfaces.Gateways.Files;
    using API.Interfaces.Services.Factories;
    using Capabilities;
    using Microsoft.Office.Interop.Outlook;
    using Application = Microsoft.Office.Interop.Outlook.Application;
    using Exception = System.Exception;


    /// <summary>
    /// OutlookVCardAttachment
    /// </summary>
    /// <seealso cref="braraVio.Outlook.Synchronisation.Gateways.Capabilities.BaseFileable" />
    /// <seealso cref="braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Files.IOlVCardAttachment" />
    /// <seealso cref="braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities.IFileable" />
    /// <seealso cref="braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Queries.IQueryable" />
    internal sealed partial class OutlookVCardAttachment : BaseFileable, IOlVCardAttachment
    {
        /// <summary>
        /// The is disposed
        /// </summary>
        private bool _isDisposed;

        /// <summary>
        /// The image
        /// </summary>
        private static BitmapImage _image;

        /// <summary>
        /// The v card extension
        /// </summary>
        private const string VCardExtension = ".vcf";

        /// <summary>
        /// Initializes a new instance of the <see cref="OutlookVCardAttachment"/> class.
        /// </summary>
        /// <param name="factory">The factory.</param>
        public OutlookVCardAttachment(IInstanceFactory factory) : base(factory)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="OutlookVCardAttachment"/> class.
        /// </summary>
        /// <param name="attachment">The attachment.</param>
        /// <param name="factory">The factory.</param>
        public OutlookVCardAttachment(Attachment attachment, IInstanceFactory factory) : this(factory)
        {
            // If anything in loading the card fails, the contact stays null, and every member that
            // forwards to it will then throw a null reference.
            InitVCard(attachment);
        }

        /// <summary>
        /// Finalizes an instance of the <see cref="OutlookVCardAttachment"/> class.
        /// </summary>
        ~OutlookVCardAttachment()
        {
            Dispose(false);
        }

        /// <summary>
        /// Gets the type of the data.
        /// </summary>
        /// <value>
        /// The type of the data.
        /// </value>
        public override string DataType => "braraVio.Contact";

        /// <summary>
        /// Gets the type of the file.
        /// </summary>
        /// <value>
        /// The type of the file.
        /// </value>
        public override string FileType => "VCF";

        /// <summary>
        /// Gets the image.
        /// </summary>
        /// <value>
        /// The image.
        /// </value>
        public override ImageSource Image
        {
            get
            {
                if (_image != null)
                    return _image;

                if (!(System.Windows.Application.GetResourceStream(new Uri(@"/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Assets/vcard_16.png", UriKind.RelativeOrAbsolute)) is StreamResourceInfo streamResourceInfo))
                    return _image;
                _image = new BitmapImage();
                _image.BeginInit();
                _image.StreamSource = streamResourceInfo.Stream;
                _image.EndInit();
                return _image;
            }
        }

        /// <summary>
        /// Gets the text.
        /// </summary>
        /// <value>
        /// The text.
        /// </value>
        public override string Text => _contact.Text;

        /// <summary>
        /// Begins the query.
        /// </summary>
        /// <param name="importType">The import type.</param>
        public override async Task BeginQuery(object importType)
        {
            // All query members forward to the contact built from the card, so the keys are those
            // of a contact rather than of an attachment.
            await _contact.BeginQuery(importType);
        }

        /// <summary>
        /// Queries the specified key.
        /// </summary>
        /// <param name="key">The key.</param>
        /// <returns></returns>
        public override async Task<object> Query(string key)
        {
            // Keys are lowered here as well, so callers get the same case-insensitive lookup the
            // meeting gives.
            string keyLower = key.ToLower();
            return await _contact.Query(keyLower);
        }

        /// <summary>
        /// Queries the specified key.
        /// </summary>
        /// <param name="key">The key.</param>
        /// <param name="index">The index.</param>
        /// <returns></returns>
        public override async Task<object> Query(string key, int index)
        {
            string keyLower = key.ToLower();
            return await _contact.Query(keyLower, index);
        }

        /// <summary>
        /// Ends the query.
        /// </summary>
        public override void EndQuery()
        {
            _contact.EndQuery();
        }

        /// <summary>
        /// Responds to.
        /// </summary>
        /// <param name="key">The key.</param>
        /// <returns></returns>
        public override bool RespondsTo(string key)
        {
            string keyLower = key.ToLower();
            return _contact.RespondsTo(keyLower);
        }

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            // The finalizer has nothing left to do once the contact is released, so it is
            // suppressed.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Retrieves the ol items.
        /// </summary>
        /// <param name="fieldMappings">The field mappings.</param>
        /// <param name="token">The token.</param>
        /// <returns></returns>
        public override async Task RetrieveOlItems(string[,] fieldMappings, CancellationToken token)
        {
            await _contact.RetrieveOlItems(fieldMappings, token);
        }

        /// <summary>
        /// Gets the current folder.
        /// </summary>
        /// <returns></returns>
        public override Folder GetCurrentFolder()
        {
            return _contact.GetCurrentFolder();
        }

        /// <summary>
        /// Creates the item.
        /// </summary>
        /// <param name="item">The attachment.</param>
        /// <returns></returns>
        public IOlVCardAttachment CreateItem(Attachment item)
        {
            return new OutlookVCardAttachment(item, Factory);
        }

        /// <summary>
        /// Initializes the v card.
        /// </summary>
        /// <param name="attachment">The attachment.</param>
        private void InitVCard(Attachment attachment)
        {
            string tempFileName = null;
            string tempFileNameExt = null;
            try
            {
                // Outlook runs once per machine: creating its application attaches to the running one.
                Application outlookApplication = new Application();
                // GetTempFileName creates an empty file with its own extension; the card is saved
                // beside it under the same name with ".vcf" added, so both files must be deleted.
                tempFileName = Path.GetTempFileName();
                tempFileNameExt = tempFileName + VCardExtension;
                attachment.SaveAsFile(tempFileNameExt);
                // OpenSharedItem chooses how to read the file by its extension, which is why the
                // ".vcf" name is used rather than the raw temp file.
                if (!(outlookApplication.GetNamespace("MAPI").OpenSharedItem(tempFileNameExt) is ContactItem item))
                    throw new NullReferenceException("ContactItem contact");
                // The contact is built while the file still exists; both temporary files are
                // deleted right after this, whether or not it worked.
                _contact = Factory.Create<IOutlookContact>().CreateItem(item);
            }
            catch (IOException)
            {
            }
            catch (Exception)
            {
            }
            finally
            {
                // A failure to delete either file is ignored, so the deletion can leave a
                // temporary file behind but never throws.
                try
                {
                    if (!string.IsNullOrEmpty(tempFileName) && File.Exists(tempFileName))
                        File.Delete(tempFileName);
                    if (!string.IsNullOrEmpty(tempFileNameExt) && File.Exists(tempFileNameExt))
                        File.Delete(tempFileNameExt);
                }
                catch (IOException)
                {
                }
            }
        }

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources.
        /// </summary>
        /// <param name="disposing">
        /// <c>true</c> to release both managed and unmanaged resources ; <c>false</c> to release only
        /// unmanaged resources.
        /// </param>
        private void Dispose(bool disposing)
        {
            if (_isDisposed) return;

            // Releasing the contact and setting it to null means that after disposal every
            // forwarded member throws a null reference.
            _contact?.Dispose();
            _contact = null;
            _isDisposed = true;
        }
    }
}
