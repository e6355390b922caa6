using System;
using System.Collections.Generic;
using braraVio.Common.ServiceModel;

namespace braraVio.DataConnect.Model
{
   [Serializable]
   public class RemoteRelationsRequest : MessageBodyBase<RemoteRelationsRequest>
   {
      /// <summary>
      /// Gets/Sets the OID of the content managing entity if this shall be retrieved
      /// explicitly.
      /// </summary>
      /// <seealso cref="IDataRelations.Oid"/>
      public string Oid { get; set; }

      /// <summary>
      /// Gets/Sets dependency-related relationship data that is transferred across the 
      /// one-way communication channel.
      /// </summary>
      /// <seealso cref="IDataRelations.Relations"/>
      public IDictionary<string, string> Relations { get; set; }

      /// <summary>
      /// Gets/Sets the .NET typename information about the content managing entity
      /// type.
      /// </summary>
      /// <seealso cref="IDataRelations.Typename"/>
      public string Typename { get; set; }
   }
}
