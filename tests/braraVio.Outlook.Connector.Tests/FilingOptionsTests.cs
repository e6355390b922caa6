using System;
using System.Linq;
using Xunit;
using Ol = Microsoft.Office.Interop.Outlook;

namespace braraVio.Outlook.Connector.Tests
{
    /// <summary>
    /// The filing options of the ribbon and a vCard attached to a mail, filed as the user does it
    /// (the add-in's tests: one Outlook serves them all).
    /// </summary>
    public sealed partial class AddInTests
    {
        /// <summary>
        /// With "Nach Ablage löschen" pressed, the mail filed with "Direktablage" is deleted from
        /// the inbox once it is in the record.
        /// </summary>
        [Fact]
        public void With_delete_after_filing_the_filed_mail_is_gone_from_the_inbox()
        {
            var ribbon = Search(1, "searchsenderbutton");
            WaitUntil(() => _client.ActiveTable?.RecordOid == "a2");
            _office.Run(() => ribbon.OnDeleteAfterArchivingButtonClicked(new Control("deleteafterarchivingbutton"), true));
            try
            {
                FileDirectly(ribbon);

                var inbox = _office.Outlook.Session.GetDefaultFolder(Ol.OlDefaultFolders.olFolderInbox);
                WaitUntil(() => _office.Run(() => inbox.Items.OfType<Ol.MailItem>().All(m => m.Subject != "Angebot Kran 40 t")));
                Assert.Equal(3, inbox.Items.Count);
            }
            finally
            {
                _office.Run(() => ribbon.OnDeleteAfterArchivingButtonClicked(new Control("deleteafterarchivingbutton"), false));
            }
        }

        /// <summary>
        /// A vCard attachment selected in the reading pane is read as a contact through Outlook and
        /// filed with "Direktablage": its names and company go into the record that the client
        /// shows; releasing the card's contact does not fail.
        /// </summary>
        [Fact]
        public void A_selected_vcard_attachment_is_filed_with_the_fields_of_the_card()
        {
            var ribbon = Search(1, "searchsenderbutton");
            WaitUntil(() => _client.ActiveTable?.RecordOid == "a2");
            var explorer = _office.Outlook.ActiveExplorer();
            _office.Run(() => explorer.SelectAttachments((Ol.Attachment)explorer.Selection[1].Attachments[2]));

            var observer = FileDirectly(ribbon);

            var addresses = Open("Adressen", "a2");
            Assert.Equal("Berta", addresses.Fields["Vorname"].Value);
            Assert.Equal("Bergmann", addresses.Fields["Name"].Value);
            Assert.Equal("Bergmann Kran GmbH", addresses.Fields["Firma"].Value);
            // The card and its contact are released as when Outlook shuts down (their finalizers).
            _office.Run(() => ((IDisposable)observer.Fileable).Dispose());
        }
    }
}
