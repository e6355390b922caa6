/*
 * Asks for the index descriptors of a type; the generic form sets Typename from T's
 * assembly-qualified name.
 */
using System;
using braraVio.OrgDataFacade.Public.Model;

namespace braraVio.DataConnect.Model
{
   [Serializable]
   public class RemoteIndexRequest : Common.ServiceModel.MessageBodyBase<RemoteIndexRequest>
   {
      public string Typename { get; set; }
   }

   [Serializable]
   public class RemoteIndexRequest<T> : RemoteIndexRequest where T : class, IOrgDataIdentification
   {
      public RemoteIndexRequest()
      {
         Typename = typeof(T).AssemblyQualifiedName;
      }
   }
}
