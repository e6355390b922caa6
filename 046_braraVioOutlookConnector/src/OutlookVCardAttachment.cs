using System;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using log4net;
using braraVio.ePost.Contracts;
using braraVio.ePost.Filing;
using braraVio.Outlook.Connector.Properties;
using Application = System.Windows.Application;
using AIS = braraVio.Interop.Data;
using AId = braraVio.Interop.DbServer;
using System.Threading.Tasks;
using System.Threading;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace braraVio.Outlook.Connector
{
    using Outlook = Microsoft.Office.Interop.Outlook;

    /// <summary>
    /// Exposes a vCard attachment as a contact by opening it as an Outlook contact and passing
    /// every query on to that contact.
    /// </summary>
    public sealed class OutlookVCardAttachment : BaseFileable, IOlVCardAttachment, IQueryable
    {
        private bool _isDisposed;
        private OutlookContact _contact;
        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        private static BitmapImage _image;
        private const string VCardExtension = ".vcf";

        /// <summary>
        /// Any failure is logged and rethrown, so no object is built without a contact.
        /// </summary>
        private void InitVCard(Outlook.Attachment attachment)
        {
            try
            {
                // Attaches to the running Outlook instance through the running object table
                // instead of taking the application from the caller.
                var application = Marshal.GetActiveObject("Outlook.Application") as Outlook.Application;
                if (application == null) throw new NullReferenceException("Application outlook");

                var vcardFile = Path.GetTempFileName();
                // The .vcf copy sits next to the empty .tmp file that GetTempFileName created;
                // both are deleted below.
                var vcardFileNew = vcardFile + VCardExtension;
                attachment.SaveAsFile(vcardFileNew);
                // => vcard can only be opened as contact item after copying to vcf
                var contactItem = application.GetNamespace("MAPI").OpenSharedItem(vcardFileNew) as Outlook.ContactItem;
                if (contactItem != null)
                    _contact = new OutlookContact(contactItem);
                else
                    throw new NullReferenceException("ContactItem contact");

                // These deletes are skipped when an earlier step throws, so the temp files are
                // left behind in that case.
                if (File.Exists(vcardFile)) File.Delete(vcardFile);
                if (File.Exists(vcardFileNew)) File.Delete(vcardFileNew);
            }
            catch (IOException ex)
            {
                Log.Warn(ex.Message, ex);
                throw;
            }
            catch (Exception ex)
            {
                Log.Error(ex.Message, ex);
                throw;
            }
            finally
            {
            }
        }

        public OutlookVCardAttachment(Outlook.Attachment attachment)
        {
            InitVCard(attachment);
        }

        ~OutlookVCardAttachment()
        {
            Dispose(false);
        }

        public override void BeginQuery()
        {
            _contact.BeginQuery();
        }

        public override void EndQuery()
        {
            _contact.EndQuery();
        }

        public override string DataType => "braraVio.Contact";

        public override ImageSource Image
        {
            get
            {
                if (_image != null) return _image;

                var resourceInfo = Application.GetResourceStream(new Uri("/Assets/vcard_16.png",
                    UriKind.RelativeOrAbsolute));
                if (resourceInfo == null) return _image;

                _image = new BitmapImage();
                _image.BeginInit();
                _image.StreamSource = resourceInfo.Stream;
                _image.EndInit();

                return _image;
            }
        }

        public override string Text => _contact.Text;

        public override bool RespondsTo(string key)
        {
            var lowerKey = key.ToLower();
            return _contact.RespondsTo(lowerKey);
        }

        public override object Query(string key)
        {
            var lowerKey = key.ToLower();
            return _contact.Query(lowerKey);
        }

        public override object Query(string key, int index)
        {
            var lowerKey = key.ToLower();
            return _contact.Query(lowerKey, index);
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        private void Dispose(bool disposing)
        {
            if (_isDisposed) return;
            if (disposing)
            {
            }

            // The contact is disposed even from the finalizer, and that contact may already have
            // been finalized.
            _contact?.Dispose();
            _contact = null;
            _isDisposed = true;
        }

        public override async Task RetrieveOlItems(string[,] fieldMappings, CancellationToken token)
        {
            await _contact.RetrieveOlItems(fieldMappings, token);
        }

        public override Outlook.Folder GetCurrentFolder()
        {
            return _contact.GetCurrentFolder();
        }
    }
}
