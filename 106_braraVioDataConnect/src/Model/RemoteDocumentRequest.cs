/*
 * Asks for one block of a document, naming the entry and document ids, the block size and the
 * block number.
 */
using System;

namespace braraVio.DataConnect.Model
{
   [Serializable]
   public class RemoteDocumentRequest : Common.ServiceModel.MessageBodyBase<RemoteDocumentRequest>
   {
      public int BlockSize { get; set; }

      public int BlockNumber { get; set; }

      public Guid DocumentOid { get; set; }

      public Guid EntryOid { get; set; }
   }
}
