using System;
using System.Collections.ObjectModel;
using System.Reflection;
using braraVio.Preview.Common.Logging;
using braraVio.Preview.Models.DTO;
using braraVio.Preview.ViewModels;

namespace braraVio.Preview
{
    public sealed partial class DatabaseManager
    {
        /// <summary>
        /// Lists the files attached to a PDF document (e.g. the XML of an e-invoice) as entries of
        /// their own after it: the PDF tool (ProgId braraVio.Tools.Pdf) extracts them from the
        /// linked file or from a temporary copy of the stored document. A failure is listed as an
        /// error entry.
        /// </summary>
        private void AddAttachmentViewModel(IViewModelBase document, TableChangedWrapper wrapper, bool isLinked, ref ObservableCollection<IViewModelBase> docs)
        {
            if (!string.Equals(document.FileExtension, _pdfExtension, StringComparison.OrdinalIgnoreCase))
                return;

            try
            {
                var pdfFile = isLinked ? document.FilePath : GetTempFile(document);
                var attachments = (object[])_progType.InvokeMember(_comObjectMethodName, BindingFlags.InvokeMethod, null, _comObject, new object[] { pdfFile });
                foreach (object[] attachment in attachments)
                {
                    // name, bytes, extension, size, creation date, modification date
                    var pdfAttachment = new PdfAttachment(document.FieldName, (string)attachment[0], (byte[])attachment[1], (string)attachment[2],
                        Convert.ToInt64(attachment[3]), (DateTime)attachment[4], (DateTime)attachment[5], null);
                    docs.Add(new PdfAttachmentViewModel(pdfAttachment, _badFiles, _canPreviewAll, wrapper));
                }
                _log.InfoIfEnabled(() => String.Format("{0} attachment(s) of \"{1}\" listed", attachments.Length, document.FieldName));
            }
            catch (Exception ex)
            {
                _log.ErrorIfEnabled(() => String.Format("Exception while extracting the attachments of \"{0}\": {1}", document.FieldName, ex));
                docs.Add(new ErrorViewModel(wrapper, String.Empty, ex));
            }
        }
    }
}
