using System.ComponentModel.Composition;
using System;
using braraVio.ePost.Contracts;
using braraVio.ePost.Filing;

namespace braraVio.Outlook.Connector
{
    [Export(typeof(IDocumentManager))]
    public sealed partial class DocumentManager : IDocumentManager
    {
        #region Imports

        [Import]
        public Lazy<FilingTaskPane> ArchivingTaskPane { get; set; }

        [Import]
        public Lazy<ArchivingControl> ArchivingControl { get; set; }

        #endregion Imports

        #region IDocumentService

        public bool TryRemoveDocument(object document)
        {
            return false;
        }

        #endregion
    }
}
