/*
 * Turns the selection in Outlook's active explorer into wrapper objects made through an instance
 * factory, and raises SelectionChanged for subscribers. When the preview pane is visible,
 * SelectedElements prefers selected attachments, with vCards first. Otherwise it wraps the
 * selected items by their Outlook type. COM objects read during a pass go into a release pool that
 * is disposed when the pass ends.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Files;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Interops;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Selections
{
    internal sealed partial class OutlookSelectionSource : IElementSelectionSource
    {
        /// <summary>
        /// It is compared against the lower-cased extension of an attachment's file name, so ".VCF"
        /// also matches.
        /// </summary>
        private const string VCardExtension = ".vcf";

        private readonly IInstanceFactory _factory;
        #region Constructors
        public OutlookSelectionSource(IInstanceFactory factory)
        {
            _factory = factory;
        }
        #endregion

        #region Properties

        public Microsoft.Office.Interop.Outlook.Application Application { get; private set; }
        public Microsoft.Office.Interop.Outlook.Explorer ActiveExplorer { get; private set; }
        public bool IsActive { get; set; }
        #endregion

        #region Methods

        public IEnumerable<object> SelectedElements
        {
            get
            {
                // Until both are set there is nothing to read, so an empty list is returned rather
                // than null.
                if (Application == null || ActiveExplorer == null)
                {
                    return new List<IOutlookMessage>();
                }

                // When the user's current explorer differs from the cached one,
                // SetOutlookApplication is called again with the same Application before the
                // selection is read.
                if (Application.ActiveExplorer() != ActiveExplorer)
                {
                    SetOutlookApplication(Application);
                }
                var outlookItems = new List<object>();

                // Each COM object passed through Infuse is held by the pool and released when the
                // pool is disposed at the end of this block, including on the early returns.
                using (var pool = _factory.Create<IComReleasePool>())
                {
                    var mailItems = pool.Infuse(ActiveExplorer.Selection);

                    if (IsPreviewVisible())
                    {
                        var oAttachments = pool.Infuse(ActiveExplorer.AttachmentSelection);

                        //vCards

                        // vCards are not identified as such.  For now we look to a set of filters for attachments.
                        var oVCard = _factory.Create<IOlVCardAttachment>();

                        // Example: with card.VCF and report.pdf both selected on a mail, only the
                        // card comes back, as a vCard item. The pdf is dropped by the early return
                        // below.
                        outlookItems.AddRange(oAttachments.OfType<Attachment>().Where(a =>
                            pool.Infuse(a.Parent) is MailItem &&
                            Path.GetExtension(a.FileName)?.ToLower() == VCardExtension).Select(a => oVCard.CreateItem(a)));

                        if (outlookItems.Count > 0)
                        {
                            return outlookItems;
                        }

                        // Folders or any other Microsoft.Office.Interop.Outlook type of attachment are not identified at all.  For now they are identified as an attachment
                        var oAttachment = _factory.Create<IOutlookAttachment>();
                        // This is reached only when no vCard matched. Any selected attachment
                        // whose parent is a mail item is then wrapped as a plain attachment.
                        outlookItems.AddRange(oAttachments.OfType<Attachment>()
                            .Where(a => pool.Infuse(a.Parent) is MailItem)
                            .Select(a => oAttachment.CreateItem(a)));

                        if (outlookItems.Count > 0)
                        {
                            return outlookItems;
                        }
                    }
                    // This is reached when the preview pane is hidden or no qualifying attachment
                    // was selected. Results are grouped by type in this order: messages, reports,
                    // contacts, appointments, meetings. For example, two mails and a contact give
                    // two messages followed by one contact.
                    var oMessage = _factory.Create<IOutlookMessage>();
                    outlookItems.AddRange(mailItems.OfType<MailItem>().Select(mi => oMessage.CreateItem(mi)));

                    var oReport = _factory.Create<IOutlookReport>();
                    outlookItems.AddRange(ActiveExplorer.Selection.OfType<ReportItem>().Select(ri => oReport.CreateItem(ri)));

                    var oContact = _factory.Create<IOutlookContact>();
                    outlookItems.AddRange(mailItems.OfType<ContactItem>().Select(ci => oContact.CreateItem(ci)));

                    var oAppointment = _factory.Create<IOutlookAppointment>();
                    outlookItems.AddRange(mailItems.OfType<AppointmentItem>().Select(ai => oAppointment.CreateItem(ai)));

                    var oMeeting = _factory.Create<IOutlookMeeting>();
                    outlookItems.AddRange(mailItems.OfType<MeetingItem>().Select(mi => oMeeting.CreateItem(mi)));
                }

                return outlookItems;
            }
        }
        #endregion

        #region Event Methods

        /// <summary>
        /// It checks Outlook's current explorer rather than the cached one, and releases it through
        /// its own pool.
        /// </summary>
        private bool IsPreviewVisible()
        {
            using (var pool = _factory.Create<IComReleasePool>())
            {
                var oActiveExplorer = pool.Infuse(Application.ActiveExplorer());
                return oActiveExplorer != null && oActiveExplorer.IsPaneVisible(OlPane.olPreview);
            }
        }

        private void OnSelectionChanged(EventArgs e)
        {
            SelectionChanged?.Invoke(this, e);
        }

        /// <summary>
        /// An exception from a subscriber is caught and discarded here. Handlers later in the
        /// invocation list do not run after one throws.
        /// </summary>
        private void OnAttachmentSelectionChanged()
        {
            try
            {
                OnSelectionChanged(EventArgs.Empty);
            }
            catch (System.Exception )
            {
            }
        }

        private void OnExplorerSelectionChanged()
        {
            try
            {
                OnSelectionChanged(EventArgs.Empty);
            }
            catch (System.Exception)
            {
            }
        }

        public event EventHandler SelectionChanged;
        #endregion
    }
}
