/*
 * Asks for a single entry by OID and type name, limited to the named fields.
 */
using System;
using System.Collections.Generic;

namespace braraVio.DataConnect.Model
{
   [Serializable]
   public class RemoteEntryRequest : Common.ServiceModel.MessageBodyBase<RemoteEntryRequest>
   {
      public IEnumerable<string> Fieldnames { get; set; }

      public Guid Oid { get; set; }

      public string Typename { get; set; }
   }
}
