using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.IO;
using System.Linq;
using System.Reflection;
using log4net;
using braraVio.ePost.Contracts;
using outlookInterop = Microsoft.Office.Interop.Outlook;

namespace braraVio.Outlook.Connector
{
    [Export(typeof(IElementSelectionSource))]
    [Export(typeof(OutlookSelectionSource))]
    public sealed partial class OutlookSelectionSource : IElementSelectionSource
    {
        private const string VCardExtension = ".vcf";
        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        public outlookInterop.Application Application { get; private set; }

        public outlookInterop.Explorer ActiveExplorer { get; private set; }

        public bool IsActive { get; set; }

        /// <summary>
        /// Items from the preview pane's attachment selection take priority: vCards first, then any
        /// other mail attachment, and only when there are none is the explorer selection wrapped.
        /// </summary>
        public IEnumerable<Object> SelectedElements
        {
            get
            {
                // With no explorer attached, an empty list is returned rather than null.
                if (Application == null || ActiveExplorer == null)
                    return new List<OutlookMessage>();

                // when opening another mail in a seperate window and another open mail window looses focus => wrong selection
                if (Application.ActiveExplorer() != ActiveExplorer)
                    SetOutlookApplication(Application);

                var result = new List<Object>();
                using (var pool = new ComReleasePool())
                {
                    var selection = pool.Infuse(ActiveExplorer.Selection);

                    if (IsPreviewVisible())
                    {
                        var attachmentSelection = pool.Infuse(ActiveExplorer.AttachmentSelection);

                        //1. check for vcard attachment
                        result.AddRange(from x in attachmentSelection.OfType<outlookInterop.Attachment>()
                                        where
                                            pool.Infuse(x.Parent) is outlookInterop.MailItem &&
                                            Path.GetExtension(x.FileName)?.ToLower() == VCardExtension
                                        select new OutlookVCardAttachment(x));
                        // Returning here means that selecting a vCard hides every other selected
                        // attachment.
                        if (result.Count > 0) return result;

                        //2. special case check forward
                        result.AddRange(from x in attachmentSelection.OfType<outlookInterop.Attachment>()
                                        where pool.Infuse(x.Parent) is outlookInterop.MailItem
                                        select new OutlookAttachment(x));
                        if (result.Count > 0) return result;
                    }

                    result.AddRange(selection.OfType<outlookInterop.MailItem>().Select(x => new OutlookMessage(x)));
                    result.AddRange(
                        ActiveExplorer.Selection.OfType<outlookInterop.ReportItem>().Select(x => new OutlookReport(x)));
                    result.AddRange(selection.OfType<outlookInterop.ContactItem>().Select(x => new OutlookContact(x)));
                    result.AddRange(
                        selection.OfType<outlookInterop.AppointmentItem>().Select(x => new OutlookAppointment(x)));
                }

                return result;
            }
        }

        /// <summary>
        /// Attachment selection is only examined while the reading pane is shown.
        /// </summary>
        private bool IsPreviewVisible()
        {
            using (var pool = new ComReleasePool())
            {
                var explorer = pool.Infuse(Application.ActiveExplorer());
                return explorer != null && explorer.IsPaneVisible(outlookInterop.OlPane.olPreview);
            }
        }

        public event EventHandler SelectionChanged;

        private void OnSelectionChanged(EventArgs e)
        {
            var handler = SelectionChanged;
            handler?.Invoke(this, e);
        }

        /// <summary>
        /// Errors thrown by subscribers are logged and never reach Outlook's event source.
        /// </summary>
        private void OnAttachmentSelectionChanged()
        {
            try
            {
                OnSelectionChanged(EventArgs.Empty);
            }
            catch (Exception exc)
            {
                Log.Error(exc.Message, exc);
            }
        }

        private void OnExplorerSelectionChanged()
        {
            try
            {
                OnSelectionChanged(EventArgs.Empty);
            }
            catch (Exception exc)
            {
                Log.Error(exc.Message, exc);
            }
        }
    }
}
